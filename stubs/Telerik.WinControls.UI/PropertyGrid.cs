// Stand-in for Telerik's RadPropertyGrid (Telerik.WinControls.UI assembly): a store of PropertyStoreItems (or
// any object's properties) shown as rows, grouped by category, each row with a label and the editor control
// that EditorRequired chose; a row's value goes through PropertyValidating before it is written back.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Telerik.WinControls.UI
{
    public class PropertyStoreItem : INotifyPropertyChanged
    {
        private object _value;

        public PropertyStoreItem(Type propertyType, string propertyName, object value) : this(propertyType, propertyName, value, string.Empty, string.Empty) { }
        public PropertyStoreItem(Type propertyType, string propertyName, object value, string description) : this(propertyType, propertyName, value, description, string.Empty) { }
        public PropertyStoreItem(Type propertyType, string propertyName, object value, string description, string category) : this(propertyType, propertyName, value, description, category, false) { }
        public PropertyStoreItem(Type propertyType, string propertyName, object value, string description, string category, bool readOnly)
        {
            PropertyType = propertyType; PropertyName = propertyName; _value = value; Description = description; Category = category; ReadOnly = readOnly;
        }

        public Type PropertyType { get; set; }
        public string PropertyName { get; set; }
        public string Description { get; set; }
        public string Category { get; set; }
        public bool ReadOnly { get; set; }
        public string Label { get; set; }
        public virtual List<Attribute> Attributes { get; set; } = new List<Attribute>();
        public event PropertyChangedEventHandler PropertyChanged;

        public virtual object Value
        {
            get => _value;
            set { if (Equals(_value, value)) return; _value = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Value))); }
        }

        /// <summary>The shown name: Label, a DisplayNameAttribute, or the property name.</summary>
        internal string DisplayLabel => !string.IsNullOrEmpty(Label) ? Label : Attributes?.OfType<DisplayNameAttribute>().Select(a => a.DisplayName).FirstOrDefault() ?? PropertyName;
    }

    public class RadPropertyStore : ICollection<PropertyStoreItem>
    {
        private readonly List<PropertyStoreItem> _items = new List<PropertyStoreItem>();
        public int Count => _items.Count;
        public bool IsReadOnly => false;
        public PropertyStoreItem this[int index] => _items[index];
        public PropertyStoreItem this[string propertyName] => _items.FirstOrDefault(i => i.PropertyName == propertyName);
        public void Add(PropertyStoreItem item) => _items.Add(item);
        public void Add(Type propertyType, string propertyName, object value) => _items.Add(new PropertyStoreItem(propertyType, propertyName, value));
        public void AddRange(IEnumerable<PropertyStoreItem> items) => _items.AddRange(items);
        public void Clear() => _items.Clear();
        public bool Contains(PropertyStoreItem item) => _items.Contains(item);
        public void CopyTo(PropertyStoreItem[] array, int arrayIndex) => _items.CopyTo(array, arrayIndex);
        public bool Remove(PropertyStoreItem item) => _items.Remove(item);
        public IEnumerator<PropertyStoreItem> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract class PropertyGridItemBase
    {
        public string Name { get; protected set; }
        public string Label { get; set; }
        public string Description { get; set; }
        public bool Expanded { get; set; } = true;
        public bool Visible { get; set; } = true;
        public object Tag { get; set; }
        public RadPropertyGrid PropertyGrid { get; internal set; }
    }

    /// <summary>A row of the grid, showing one store item or object property.</summary>
    public class PropertyGridItem : PropertyGridItemBase
    {
        private readonly PropertyStoreItem _storeItem;
        private readonly PropertyDescriptor _descriptor;
        private readonly object _component;

        internal PropertyGridItem(PropertyStoreItem storeItem)
        {
            _storeItem = storeItem;
            Name = storeItem.PropertyName;
            Label = storeItem.DisplayLabel;
            Description = storeItem.Description;
            Category = string.IsNullOrEmpty(storeItem.Category) ? "Misc" : storeItem.Category;
        }

        internal PropertyGridItem(PropertyDescriptor descriptor, object component)
        {
            _descriptor = descriptor;
            _component = component;
            Name = descriptor.Name;
            Label = descriptor.DisplayName;
            Description = descriptor.Description;
            Category = string.IsNullOrEmpty(descriptor.Category) ? "Misc" : descriptor.Category;
        }

        public string Category { get; }
        public Type PropertyType => _storeItem?.PropertyType ?? _descriptor.PropertyType;
        public bool ReadOnly => _storeItem?.ReadOnly ?? _descriptor.IsReadOnly;
        public string ErrorMessage { get; set; } = string.Empty;
        public object Value
        {
            get => _storeItem != null ? _storeItem.Value : _descriptor.GetValue(_component);
            set { if (_storeItem != null) _storeItem.Value = value; else _descriptor.SetValue(_component, value); }
        }
        public PropertyStoreItem StoreItem => _storeItem;
        public string FormattedValue => Convert.ToString(Value);
    }

    public class PropertyGridGroupItem : PropertyGridItemBase
    {
        internal PropertyGridGroupItem(string name) { Name = name; Label = name; }
        public List<PropertyGridItem> GridItems { get; } = new List<PropertyGridItem>();
    }

    public class PropertyGridGroupItemCollection : IEnumerable<PropertyGridGroupItem>
    {
        internal readonly List<PropertyGridGroupItem> List = new List<PropertyGridGroupItem>();
        public PropertyGridGroupItem this[string name] => List.FirstOrDefault(g => g.Name == name);
        public int Count => List.Count;
        public IEnumerator<PropertyGridGroupItem> GetEnumerator() => List.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class PropertyGridItemCollection : IEnumerable<PropertyGridItem>
    {
        internal readonly List<PropertyGridItem> List = new List<PropertyGridItem>();
        public PropertyGridItem this[string name] => List.FirstOrDefault(i => i.Name == name);
        public int Count => List.Count;
        public IEnumerator<PropertyGridItem> GetEnumerator() => List.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>The element of one row; its editor's OwnerElement.</summary>
    public class PropertyGridItemElement : RadElement
    {
        internal PropertyGridItemElement(PropertyGridItem data, PropertyGridTableElement table) { Data = data; PropertyTableElement = table; }
        public PropertyGridItem Data { get; }
        public PropertyGridTableElement PropertyTableElement { get; }
        public IValueEditor Editor { get; internal set; }
    }

    /// <summary>The rows of a grid; EndEdit commits the row being edited.</summary>
    public class PropertyGridTableElement : RadElement
    {
        private readonly RadPropertyGrid _grid;
        internal PropertyGridTableElement(RadPropertyGrid grid) { _grid = grid; }
        public bool IsEditing => _grid.IsEditing;
        public IValueEditor ActiveEditor => _grid.ActiveRow?.Editor;
        public bool EndEdit() => _grid.EndEdit();
        public void CancelEdit() => _grid.CancelEdit();
        public PropertyGridItemBase SelectedGridItem => _grid.ActiveRow?.Data;
    }

    public class PropertyGridEditorRequiredEventArgs : EventArgs
    {
        public PropertyGridEditorRequiredEventArgs(PropertyGridItemBase item, Type editorType) { Item = item; EditorType = editorType; }
        public PropertyGridItemBase Item { get; }
        public Type EditorType { get; set; }
        public IValueEditor Editor { get; set; }
    }

    public class PropertyGridItemEditorInitializedEventArgs : EventArgs
    {
        public PropertyGridItemEditorInitializedEventArgs(PropertyGridItemBase item, IValueEditor editor) { Item = item; Editor = editor; }
        public PropertyGridItemBase Item { get; }
        public IValueEditor Editor { get; }
    }

    public class PropertyValidatingEventArgs : CancelEventArgs
    {
        public PropertyValidatingEventArgs(PropertyGridItemBase item, object newValue, object oldValue) { Item = item; NewValue = newValue; OldValue = oldValue; }
        public PropertyGridItemBase Item { get; }
        public object NewValue { get; }
        public object OldValue { get; }
    }

    public class PropertyValidatedEventArgs : EventArgs
    {
        public PropertyValidatedEventArgs(PropertyGridItemBase item) { Item = item; }
        public PropertyGridItemBase Item { get; }
    }

    public class PropertyGridItemValueChangedEventArgs : EventArgs
    {
        public PropertyGridItemValueChangedEventArgs(PropertyGridItemBase item) { Item = item; }
        public PropertyGridItemBase Item { get; }
    }

    public class PropertyGridItemEditingEventArgs : CancelEventArgs
    {
        public PropertyGridItemEditingEventArgs(PropertyGridItemBase item) { Item = item; }
        public PropertyGridItemBase Item { get; }
    }

    public class PropertyGridItemEditedEventArgs : EventArgs
    {
        public PropertyGridItemEditedEventArgs(PropertyGridItemBase item, bool canceled) { Item = item; Canceled = canceled; }
        public PropertyGridItemBase Item { get; }
        public bool Canceled { get; }
    }

    public class PropertyGridSelectedObjectChangingEventArgs : CancelEventArgs
    {
        public PropertyGridSelectedObjectChangingEventArgs(object selectedObject) { SelectedObject = selectedObject; }
        public object SelectedObject { get; }
    }

    public class PropertyGridSelectedObjectChangedEventArgs : EventArgs
    {
        public PropertyGridSelectedObjectChangedEventArgs(object selectedObject) { SelectedObject = selectedObject; }
        public object SelectedObject { get; }
    }

    public class RadPropertyGrid : UserControl, ISupportInitialize
    {
        private readonly TableLayoutPanel _table = new TableLayoutPanel { Dock = DockStyle.Top, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, ColumnCount = 2 };
        private readonly Panel _scroll = new Panel { Dock = DockStyle.Fill, AutoScroll = true };
        private readonly Label _description = new Label { Dock = DockStyle.Bottom, Height = 48, Padding = new Padding(4), BorderStyle = BorderStyle.FixedSingle };
        private readonly ErrorProvider _errors = new ErrorProvider { BlinkStyle = ErrorBlinkStyle.NeverBlink };
        private readonly List<PropertyGridItemElement> _rows = new List<PropertyGridItemElement>();
        private readonly HashSet<PropertyGridItemElement> _invalid = new HashSet<PropertyGridItemElement>();
        private object _selectedObject;

        public RadPropertyGrid()
        {
            _table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 40));
            _table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 60));
            _scroll.Controls.Add(_table);
            Controls.Add(_scroll);
            Controls.Add(_description);
            PropertyTableElement = new PropertyGridTableElement(this);
        }

        public event EventHandler<PropertyGridSelectedObjectChangingEventArgs> SelectedObjectChanging;
        public event EventHandler<PropertyGridSelectedObjectChangedEventArgs> SelectedObjectChanged;
        public event EventHandler<PropertyGridEditorRequiredEventArgs> EditorRequired;
        public event EventHandler<PropertyGridItemEditorInitializedEventArgs> EditorInitialized;
        public event EventHandler<PropertyValidatingEventArgs> PropertyValidating;
        public event EventHandler<PropertyValidatedEventArgs> PropertyValidated;
        public event EventHandler<PropertyGridItemValueChangedEventArgs> PropertyValueChanged;
        public event EventHandler<PropertyGridItemEditingEventArgs> Editing;
        public event EventHandler<PropertyGridItemEditedEventArgs> Edited;

        public PropertyGridTableElement PropertyTableElement { get; }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public PropertyGridItemCollection Items { get; } = new PropertyGridItemCollection();
        public PropertyGridGroupItemCollection Groups { get; } = new PropertyGridGroupItemCollection();
        public PropertySort PropertySort { get; set; } = PropertySort.CategorizedAlphabetical;
        public SortOrder SortOrder { get; set; } = SortOrder.None;
        public bool HelpVisible { get => _description.Visible; set => _description.Visible = value; }
        public bool ToolbarVisible { get; set; }
        public string ThemeName { get; set; }
        public bool ReadOnly { get; set; }
        internal PropertyGridItemElement ActiveRow { get; private set; }
        public PropertyGridItemBase SelectedGridItem => ActiveRow?.Data;

        /// <summary>True while a row holds a value that failed validation (or is not yet committed).</summary>
        public bool IsEditing => _invalid.Count > 0;

        /// <summary>A RadPropertyStore shows its items; any other object shows its browsable properties.</summary>
        public object SelectedObject
        {
            get => _selectedObject;
            set
            {
                var changing = new PropertyGridSelectedObjectChangingEventArgs(value);
                SelectedObjectChanging?.Invoke(this, changing);
                if (changing.Cancel) return;
                _selectedObject = value;
                BuildRows();
                SelectedObjectChanged?.Invoke(this, new PropertyGridSelectedObjectChangedEventArgs(value));
            }
        }

        private void BuildRows()
        {
            _table.SuspendLayout();
            foreach (Control c in _table.Controls.Cast<Control>().ToList()) c.Dispose();
            _table.Controls.Clear();
            _table.RowStyles.Clear();
            _table.RowCount = 0;
            foreach (var row in _rows) (row.Editor as IDisposable)?.Dispose();
            _rows.Clear();
            _invalid.Clear();
            ActiveRow = null;
            Items.List.Clear();
            Groups.List.Clear();

            IEnumerable<PropertyGridItem> items;
            if (_selectedObject is RadPropertyStore store) items = store.Select(i => new PropertyGridItem(i)).ToList();
            else if (_selectedObject != null)
                items = TypeDescriptor.GetProperties(_selectedObject).Cast<PropertyDescriptor>().Where(p => p.IsBrowsable).Select(p => new PropertyGridItem(p, _selectedObject)).ToList();
            else items = new PropertyGridItem[0];

            var list = items.ToList();
            if (PropertySort == PropertySort.Alphabetical || PropertySort == PropertySort.CategorizedAlphabetical || SortOrder == SortOrder.Ascending)
                list = list.OrderBy(i => i.Label, StringComparer.CurrentCultureIgnoreCase).ToList();
            bool categorized = PropertySort == PropertySort.Categorized || PropertySort == PropertySort.CategorizedAlphabetical;
            var groups = categorized ? list.GroupBy(i => i.Category).ToList() : list.GroupBy(i => string.Empty).ToList();

            foreach (var group in groups)
            {
                PropertyGridGroupItem groupItem = null;
                if (categorized)
                {
                    groupItem = new PropertyGridGroupItem(group.Key) { PropertyGrid = this };
                    Groups.List.Add(groupItem);
                    var header = new Label { Text = group.Key, Font = new Font(Font, FontStyle.Bold), Dock = DockStyle.Fill, AutoSize = true, BackColor = SystemColors.ControlLight, Padding = new Padding(2) };
                    header.Click += (s, e) => _description.Text = groupItem.Description ?? string.Empty;
                    AddTableRow(header, null);
                }
                foreach (var item in group)
                {
                    item.PropertyGrid = this;
                    Items.List.Add(item);
                    groupItem?.GridItems.Add(item);
                    AddItemRow(item);
                }
            }
            _table.ResumeLayout();
        }

        private void AddTableRow(Control first, Control second)
        {
            int row = _table.RowCount++;
            _table.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            _table.Controls.Add(first, 0, row);
            if (second == null) _table.SetColumnSpan(first, 2);
            else _table.Controls.Add(second, 1, row);
        }

        private void AddItemRow(PropertyGridItem item)
        {
            var element = new PropertyGridItemElement(item, PropertyTableElement);
            _rows.Add(element);
            var label = new Label { Text = item.Label, AutoSize = false, Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft, Height = 22 };
            var host = new Panel { Dock = DockStyle.Fill, Height = 24, Margin = new Padding(0, 1, 0, 1) };

            var required = new PropertyGridEditorRequiredEventArgs(item, DefaultEditorType(item.PropertyType));
            EditorRequired?.Invoke(this, required);
            var editor = required.Editor ?? (required.EditorType != null ? Activator.CreateInstance(required.EditorType) as IValueEditor : null);
            element.Editor = editor;
            var editing = new PropertyGridItemEditingEventArgs(item);
            if (editor == null || item.ReadOnly || ReadOnly) editing.Cancel = true;
            else Editing?.Invoke(this, editing);

            if (editing.Cancel)
            {
                host.Controls.Add(new Label { Text = item.FormattedValue, Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft });
            }
            else
            {
                editor.Initialize(element, item.Value);
                EditorInitialized?.Invoke(this, new PropertyGridItemEditorInitializedEventArgs(item, editor));
                editor.BeginEdit();
                var control = (editor as BaseInputEditor)?.EditorElement.BuildControl() ?? new TextBox { Text = Convert.ToString(editor.Value) };
                control.Dock = DockStyle.Fill;
                host.Controls.Add(control);
                editor.ValueChanged += (s, e) => { if (!(editor is BaseTextBoxEditor)) Commit(element); };
            }

            host.Enter += (s, e) => { ActiveRow = element; _description.Text = item.Label + Environment.NewLine + item.Description; };
            host.Leave += (s, e) => Commit(element);
            label.Click += (s, e) => { ActiveRow = element; _description.Text = item.Label + Environment.NewLine + item.Description; host.SelectNextControl(host, true, true, true, false); };
            AddTableRow(label, host);
        }

        private static Type DefaultEditorType(Type type)
        {
            if (type == null) return typeof(PropertyGridTextBoxEditor);
            if (type.IsEnum || type == typeof(bool)) return typeof(PropertyGridDropDownListEditor);
            if (type == typeof(DateTime)) return typeof(PropertyGridDateTimeEditor);
            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Byte: case TypeCode.SByte: case TypeCode.Int16: case TypeCode.UInt16: case TypeCode.Int32: case TypeCode.UInt32:
                case TypeCode.Int64: case TypeCode.UInt64: case TypeCode.Single: case TypeCode.Double: case TypeCode.Decimal:
                    return typeof(PropertyGridSpinEditor);
                default:
                    return typeof(PropertyGridTextBoxEditor);
            }
        }

        /// <summary>Validates the row's editor value and writes it to the item when valid.</summary>
        private bool Commit(PropertyGridItemElement row)
        {
            var editor = row.Editor;
            var item = row.Data;
            if (editor == null) return true;
            var newValue = editor.Value;
            var oldValue = item.Value;
            bool wasInvalid = _invalid.Contains(row);
            if (!wasInvalid && (Equals(newValue, oldValue) || Convert.ToString(newValue) == Convert.ToString(oldValue))) return true;
            var validating = new PropertyValidatingEventArgs(item, newValue, oldValue);
            PropertyValidating?.Invoke(this, validating);
            var control = (editor as BaseInputEditor)?.EditorElement.Control;
            if (validating.Cancel)
            {
                _invalid.Add(row);
                if (control != null) _errors.SetError(control.Parent ?? control, string.IsNullOrEmpty(item.ErrorMessage) ? "Invalid value" : item.ErrorMessage);
                return false;
            }
            _invalid.Remove(row);
            if (control != null) _errors.SetError(control.Parent ?? control, item.ErrorMessage ?? string.Empty);
            item.Value = newValue;
            editor.EndEdit();
            editor.BeginEdit();
            PropertyValidated?.Invoke(this, new PropertyValidatedEventArgs(item));
            PropertyValueChanged?.Invoke(this, new PropertyGridItemValueChangedEventArgs(item));
            Edited?.Invoke(this, new PropertyGridItemEditedEventArgs(item, false));
            return true;
        }

        /// <summary>Commits the row being edited; false when its value is not valid.</summary>
        public bool EndEdit()
        {
            bool ok = true;
            if (ActiveRow != null) ok = Commit(ActiveRow);
            foreach (var row in _invalid.ToList()) ok &= Commit(row);
            return ok;
        }

        /// <summary>Puts the item's value back into the editor being edited.</summary>
        public void CancelEdit()
        {
            if (ActiveRow?.Editor == null) return;
            ActiveRow.Editor.Value = ActiveRow.Data.Value;
            _invalid.Remove(ActiveRow);
            var control = (ActiveRow.Editor as BaseInputEditor)?.EditorElement.Control;
            if (control != null) _errors.SetError(control.Parent ?? control, string.Empty);
            Edited?.Invoke(this, new PropertyGridItemEditedEventArgs(ActiveRow.Data, true));
        }

        public void BeginInit() { }
        public void EndInit() { }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { _errors.Dispose(); foreach (var row in _rows) (row.Editor as IDisposable)?.Dispose(); }
            base.Dispose(disposing);
        }
    }
}
