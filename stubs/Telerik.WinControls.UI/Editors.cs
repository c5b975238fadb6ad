// Stand-in for the Telerik.WinControls.UI editor elements and value editors (Telerik.WinControls.UI assembly):
// the elements a property grid row edits with (text box, browse box, drop-down list, spin, date) and the
// IValueEditor/BaseInputEditor contract; each element is shown through a stock WinForms control.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.Layouts;

namespace Telerik.WinControls.UI
{
    public enum BrowseEditorDialogType { OpenFileDialog, FolderBrowseDialog, SaveFileDialog }

    /// <summary>A text box element (a stock TextBox).</summary>
    public class RadTextBoxItem : RadItem
    {
        private bool _readOnly;
        public bool ReadOnly { get => _readOnly; set { _readOnly = value; if (Control is TextBox t) t.ReadOnly = value; } }
        public event PreviewKeyDownEventHandler PreviewKeyDown;
        public event EventHandler TextChanged;
        protected override bool ShowsTextInControl => true;

        protected override Control CreateStockControl()
        {
            var box = new TextBox { ReadOnly = _readOnly, TextAlign = Alignment == ContentAlignment.MiddleRight ? HorizontalAlignment.Right : Alignment == ContentAlignment.MiddleCenter ? HorizontalAlignment.Center : HorizontalAlignment.Left };
            box.TextChanged += (s, e) => { if (Text != box.Text) { Text = box.Text; TextChanged?.Invoke(this, e); } };
            box.PreviewKeyDown += (s, e) => PreviewKeyDown?.Invoke(this, e);
            return box;
        }
    }

    public class RadTextBoxElement : RadElement
    {
        public RadTextBoxItem TextBoxItem { get; private set; }
        public bool ReadOnly { get => TextBoxItem.ReadOnly; set => TextBoxItem.ReadOnly = value; }
        public override string Text { get => TextBoxItem != null ? TextBoxItem.Text : base.Text; set { base.Text = value; if (TextBoxItem != null) TextBoxItem.Text = value; } }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            TextBoxItem = new RadTextBoxItem();
            Children.Add(TextBoxItem);
        }
    }

    /// <summary>A push button element (a stock Button).</summary>
    public class RadButtonElement : RadItem
    {
        protected override bool ShowsTextInControl => true;
        protected override Control CreateStockControl() => new Button { Width = 24, Image = Image, UseVisualStyleBackColor = true };
    }

    /// <summary>The "..." button of a browse editor.</summary>
    public class BrowseEditorButton : RadButtonElement
    {
        public BrowseEditorButton() { Text = "..."; }
    }

    /// <summary>A text box with a button that picks a file or folder (DialogType) and puts the path in Value.</summary>
    public class RadBrowseEditorElement : RadTextBoxElement
    {
        public BrowseEditorButton BrowseButton { get; private set; }
        private BrowseEditorDialogType _dialogType;
        private CommonDialog _dialog = new OpenFileDialog { CheckFileExists = false };

        /// <summary>The kind of dialog; setting it makes a new Dialog of that kind.</summary>
        public BrowseEditorDialogType DialogType
        {
            get => _dialogType;
            set
            {
                _dialogType = value;
                _dialog?.Dispose();
                _dialog = value == BrowseEditorDialogType.FolderBrowseDialog ? new FolderBrowserDialog()
                    : value == BrowseEditorDialogType.SaveFileDialog ? (CommonDialog)new SaveFileDialog() : new OpenFileDialog { CheckFileExists = false };
            }
        }

        /// <summary>The dialog the browse button shows (callers may set its filter and title).</summary>
        public CommonDialog Dialog => _dialog;
        public event EventHandler ValueChanged;

        public string Value
        {
            get => TextBoxItem.Text;
            set { var v = value ?? string.Empty; if (TextBoxItem.Text != v) { TextBoxItem.Text = v; ValueChanged?.Invoke(this, EventArgs.Empty); } }
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            BrowseButton = new BrowseEditorButton();
            BrowseButton.SetValue(DockLayoutPanel.DockProperty, Dock.Right);
            Children.Remove(TextBoxItem);
            var panel = new DockLayoutPanel { LastChildFill = true };
            panel.Children.Add(BrowseButton);
            panel.Children.Add(TextBoxItem);
            Children.Add(panel);
            BrowseButton.Click += (s, e) => ShowDialog();
        }

        /// <summary>Shows the file or folder dialog and takes the chosen path.</summary>
        protected virtual void ShowDialog()
        {
            var owner = TextBoxItem.Control?.FindForm();
            switch (_dialog)
            {
                case FolderBrowserDialog folder:
                    folder.SelectedPath = Value;
                    if (folder.ShowDialog(owner) == DialogResult.OK) Value = folder.SelectedPath;
                    break;
                case FileDialog file:
                    file.FileName = Value;
                    if (file.ShowDialog(owner) == DialogResult.OK) Value = file.FileName;
                    break;
            }
        }

        protected override void DisposeManagedResources()
        {
            _dialog?.Dispose();
            base.DisposeManagedResources();
        }
    }

    /// <summary>The items of a drop-down list element.</summary>
    public class RadListDataItemCollection : List<RadListDataItem>
    {
        internal event EventHandler Changed;
        public void Add(string text) { Add(new RadListDataItem(text)); }
        public new void Add(RadListDataItem item) { base.Add(item); Changed?.Invoke(this, EventArgs.Empty); }
        public void AddRange(IEnumerable<string> texts) { foreach (var t in texts) base.Add(new RadListDataItem(t)); Changed?.Invoke(this, EventArgs.Empty); }
        public new void AddRange(IEnumerable<RadListDataItem> items) { base.AddRange(items); Changed?.Invoke(this, EventArgs.Empty); }
        public new void Clear() { base.Clear(); Changed?.Invoke(this, EventArgs.Empty); }
        public int IndexOf(string text) => FindIndex(i => string.Equals(i.Text, text, StringComparison.Ordinal));
    }

    /// <summary>A drop-down list element (a stock ComboBox).</summary>
    public class BaseDropDownListEditorElement : RadElement
    {
        private int _selectedIndex = -1;
        private RadDropDownStyle _style = RadDropDownStyle.DropDown;
        private bool _filling;

        public BaseDropDownListEditorElement() { Items.Changed += (s, e) => Refill(); }

        public RadListDataItemCollection Items { get; } = new RadListDataItemCollection();
        public event EventHandler SelectedIndexChanged;

        public RadDropDownStyle DropDownStyle
        {
            get => _style;
            set { _style = value; if (Control is ComboBox c) c.DropDownStyle = value == RadDropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown; }
        }

        public int SelectedIndex
        {
            get => _selectedIndex;
            set
            {
                if (_selectedIndex == value) return;
                _selectedIndex = value;
                if (value >= 0 && value < Items.Count) base.Text = Items[value].Text;
                if (Control is ComboBox c && c.SelectedIndex != value && value < c.Items.Count) c.SelectedIndex = value;
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public RadListDataItem SelectedItem => _selectedIndex >= 0 && _selectedIndex < Items.Count ? Items[_selectedIndex] : null;
        public object SelectedValue => SelectedItem?.Value ?? SelectedItem?.Text;

        public override string Text
        {
            get => SelectedItem?.Text ?? base.Text;
            set { base.Text = value; SelectedIndex = Items.IndexOf(value); }
        }

        protected override Control CreateStockControl()
        {
            var combo = new ComboBox { DropDownStyle = _style == RadDropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown, IntegralHeight = false };
            combo.SelectedIndexChanged += (s, e) => { if (!_filling) SelectedIndex = combo.SelectedIndex; };
            combo.TextChanged += (s, e) => { if (!_filling && combo.SelectedIndex < 0 && combo.DropDownStyle == ComboBoxStyle.DropDown) base.Text = combo.Text; };
            return combo;
        }

        protected override void RebuildChildren() => Refill();

        private void Refill()
        {
            if (!(Control is ComboBox combo)) return;
            _filling = true;
            try
            {
                combo.BeginUpdate();
                combo.Items.Clear();
                combo.Items.AddRange(Items.Cast<object>().ToArray());
                combo.EndUpdate();
                combo.SelectedIndex = _selectedIndex < combo.Items.Count ? _selectedIndex : -1;
            }
            finally { _filling = false; }
        }
    }

    /// <summary>A number element (a stock NumericUpDown).</summary>
    public class RadSpinElement : RadElement
    {
        private decimal _value;
        public decimal MinValue { get; set; } = decimal.MinValue;
        public decimal MaxValue { get; set; } = decimal.MaxValue;
        public int DecimalPlaces { get; set; }
        public event EventHandler ValueChanged;
        public decimal Value
        {
            get => _value;
            set { if (_value == value) return; _value = value; if (Control is NumericUpDown n && n.Value != value) n.Value = Math.Max(n.Minimum, Math.Min(n.Maximum, value)); ValueChanged?.Invoke(this, EventArgs.Empty); }
        }
        protected override Control CreateStockControl()
        {
            var n = new NumericUpDown { Minimum = MinValue, Maximum = MaxValue, DecimalPlaces = DecimalPlaces };
            n.Value = Math.Max(n.Minimum, Math.Min(n.Maximum, _value));
            n.ValueChanged += (s, e) => Value = n.Value;
            return n;
        }
    }

    /// <summary>A date element (a stock DateTimePicker).</summary>
    public class RadDateTimePickerElement : RadElement
    {
        private DateTime _value = DateTime.Today;
        public event EventHandler ValueChanged;
        public DateTime Value
        {
            get => _value;
            set { if (_value == value) return; _value = value; if (Control is DateTimePicker p && p.Value != value) p.Value = value; ValueChanged?.Invoke(this, EventArgs.Empty); }
        }
        protected override Control CreateStockControl()
        {
            var p = new DateTimePicker { Value = _value };
            p.ValueChanged += (s, e) => Value = p.Value;
            return p;
        }
    }

    /// <summary>An editor of one value, shown in a property grid row.</summary>
    public interface IValueEditor
    {
        object Value { get; set; }
        void Initialize(object owner, object value);
        void BeginEdit();
        bool EndEdit();
        bool Validate();
        event EventHandler ValueChanged;
    }

    public abstract class BaseInputEditor : IValueEditor, IDisposable
    {
        private RadElement _editorElement;
        private object _value;

        /// <summary>The element this editor edits with, created once by CreateEditorElement.</summary>
        public RadElement EditorElement => _editorElement ?? (_editorElement = CreateEditorElement());

        /// <summary>The grid row element that owns this editor.</summary>
        public RadElement OwnerElement { get; private set; }
        public bool IsInitalizing { get; private set; }
        public bool IsModified { get; protected set; }
        public virtual Type DataType => typeof(object);
        public virtual object Value { get => _value; set => _value = value; }

        public event EventHandler ValueChanged;
        public event CancelEventHandler ValueChanging;
        public event EventHandler Validated;

        protected abstract RadElement CreateEditorElement();

        public virtual void Initialize(object owner, object value)
        {
            IsInitalizing = true;
            try
            {
                OwnerElement = owner as RadElement;
                Value = value;
                IsModified = false;
            }
            finally { IsInitalizing = false; }
        }

        public virtual void BeginEdit() { }
        public virtual bool EndEdit() => true;
        public virtual bool Validate() { Validated?.Invoke(this, EventArgs.Empty); return true; }

        protected virtual void OnValueChanged()
        {
            if (IsInitalizing) return;
            IsModified = true;
            ValueChanged?.Invoke(this, EventArgs.Empty);
        }

        protected virtual bool OnValueChanging()
        {
            var e = new CancelEventArgs();
            ValueChanging?.Invoke(this, e);
            return !e.Cancel;
        }

        public void Dispose() => _editorElement?.Dispose();
    }

    public class BaseTextBoxEditor : BaseInputEditor
    {
        public override Type DataType => typeof(string);
        protected RadTextBoxElement TextBoxElement => (RadTextBoxElement)EditorElement;
        public override object Value
        {
            get => TextBoxElement.TextBoxItem.Text;
            set => TextBoxElement.TextBoxItem.Text = Convert.ToString(value, CultureInfo.CurrentCulture) ?? string.Empty;
        }
        protected override RadElement CreateEditorElement() => new RadTextBoxElement();
    }

    public class PropertyGridTextBoxEditor : BaseTextBoxEditor
    {
        private Type _valueType = typeof(string);
        public override Type DataType => _valueType;
        public override void Initialize(object owner, object value)
        {
            _valueType = (owner as PropertyGridItemElement)?.Data?.PropertyType ?? value?.GetType() ?? typeof(string);
            base.Initialize(owner, value);
        }
        /// <summary>The text converted to the property's type (the text when it does not convert).</summary>
        public override object Value
        {
            get
            {
                var text = (string)base.Value;
                if (_valueType == typeof(string) || _valueType == typeof(object)) return text;
                try { return TypeDescriptor.GetConverter(_valueType).ConvertFromString(null, CultureInfo.CurrentCulture, text); }
                catch (Exception) { return text; }
            }
            set => base.Value = value;
        }
    }

    public class BaseDropDownListEditor : BaseInputEditor
    {
        public BaseDropDownListEditor() { }
        public override Type DataType => typeof(string);
        protected BaseDropDownListEditorElement DropDownElement => (BaseDropDownListEditorElement)EditorElement;
        public override object Value
        {
            get => DropDownElement.Text;
            set
            {
                var text = Convert.ToString(value, CultureInfo.CurrentCulture) ?? string.Empty;
                int index = DropDownElement.Items.IndexOf(text);
                if (index >= 0) DropDownElement.SelectedIndex = index; else DropDownElement.Text = text;
            }
        }
        protected override RadElement CreateEditorElement()
        {
            var element = new BaseDropDownListEditorElement();
            element.SelectedIndexChanged += (s, e) => OnValueChanged();
            return element;
        }
    }

    /// <summary>A drop-down of an enum's or a bool's values.</summary>
    public class PropertyGridDropDownListEditor : BaseDropDownListEditor
    {
        private Type _valueType;
        public override Type DataType => _valueType ?? typeof(string);
        public override void Initialize(object owner, object value)
        {
            _valueType = (owner as PropertyGridItemElement)?.Data?.PropertyType ?? value?.GetType();
            var element = DropDownElement;
            element.DropDownStyle = RadDropDownStyle.DropDownList;
            element.Items.Clear();
            if (_valueType != null && _valueType.IsEnum) element.Items.AddRange(Enum.GetNames(_valueType));
            else if (_valueType == typeof(bool)) element.Items.AddRange(new[] { bool.TrueString, bool.FalseString });
            base.Initialize(owner, value);
        }
        public override object Value
        {
            get
            {
                var text = (string)base.Value;
                if (_valueType != null && _valueType.IsEnum && Enum.IsDefined(_valueType, text ?? string.Empty)) return Enum.Parse(_valueType, text);
                if (_valueType == typeof(bool) && bool.TryParse(text, out var b)) return b;
                return text;
            }
            set => base.Value = value;
        }
    }

    public class BaseSpinEditor : BaseInputEditor
    {
        private Type _valueType = typeof(decimal);
        public override Type DataType => _valueType;
        protected RadSpinElement SpinElement => (RadSpinElement)EditorElement;
        public override void Initialize(object owner, object value)
        {
            _valueType = (owner as PropertyGridItemElement)?.Data?.PropertyType ?? value?.GetType() ?? typeof(decimal);
            SpinElement.DecimalPlaces = _valueType == typeof(decimal) || _valueType == typeof(double) || _valueType == typeof(float) ? 2 : 0;
            base.Initialize(owner, value);
        }
        public override object Value
        {
            get { try { return Convert.ChangeType(SpinElement.Value, _valueType, CultureInfo.CurrentCulture); } catch (Exception) { return SpinElement.Value; } }
            set { try { SpinElement.Value = Convert.ToDecimal(value ?? 0, CultureInfo.CurrentCulture); } catch (Exception) { SpinElement.Value = 0; } }
        }
        protected override RadElement CreateEditorElement()
        {
            var element = new RadSpinElement();
            element.ValueChanged += (s, e) => OnValueChanged();
            return element;
        }
    }

    public class PropertyGridSpinEditor : BaseSpinEditor { }

    public class BaseDateTimeEditor : BaseInputEditor
    {
        public override Type DataType => typeof(DateTime);
        public override object Value
        {
            get => ((RadDateTimePickerElement)EditorElement).Value;
            set { if (value is DateTime d) ((RadDateTimePickerElement)EditorElement).Value = d; }
        }
        protected override RadElement CreateEditorElement()
        {
            var element = new RadDateTimePickerElement();
            element.ValueChanged += (s, e) => OnValueChanged();
            return element;
        }
    }

    public class PropertyGridDateTimeEditor : BaseDateTimeEditor { }

    public class PropertyGridBrowseEditor : BaseInputEditor
    {
        public override Type DataType => typeof(string);
        public override object Value
        {
            get => ((RadBrowseEditorElement)EditorElement).Value;
            set => ((RadBrowseEditorElement)EditorElement).Value = Convert.ToString(value, CultureInfo.CurrentCulture);
        }
        protected override RadElement CreateEditorElement() => new RadBrowseEditorElement();
    }
}
