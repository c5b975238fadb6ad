// Stand-in for the DevExpress.XtraEditors editors (DevExpress.XtraEditors assembly). Each hosts the
// nearest stock control: TextEdit/MemoEdit a TextBox, ComboBoxEdit/ImageComboBoxEdit/LookUpEdit a ComboBox,
// DateEdit/TimeEdit a DateTimePicker, SpinEdit/CalcEdit a NumericUpDown, CheckEdit a CheckBox, RadioGroup
// radio buttons, HyperLinkEdit a LinkLabel; editor buttons are stock Buttons.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    /// <summary>The text box inside a TextEdit.</summary>
    public class TextBoxMaskBox : TextBox
    {
        public TextBoxMaskBox() { BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D; }
        public object EditValue { get => Text; set => Text = Convert.ToString(value); }
    }

    public class TextEdit : BaseEdit
    {
        public TextEdit()
        {
            var inner = CreateInnerControl();
            SetInnerControl(inner);
            if (inner is TextBoxMaskBox box)
            {
                box.TextChanged += (s, e) => { if (!IsSyncing) ChangeEditValue(Properties.ParseText(box.Text), false); };
                box.KeyPress += (s, e) =>
                {
                    var mask = (Properties as RepositoryItemTextEdit)?.Mask;
                    if (mask != null && !char.IsControl(e.KeyChar) && !mask.Accepts(e.KeyChar.ToString())) e.Handled = true;
                };
            }
            ApplyProperties();
        }

        public override string EditorTypeName => "TextEdit";
        public new RepositoryItemTextEdit Properties => (RepositoryItemTextEdit)base.Properties;
        protected virtual Control CreateInnerControl() => new TextBoxMaskBox();
        public TextBoxMaskBox MaskBox => InnerControl as TextBoxMaskBox;

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            var box = MaskBox;
            if (box == null || !(base.Properties is RepositoryItemTextEdit p)) return;
            box.PasswordChar = p.PasswordChar;
            box.MaxLength = p.MaxLength > 0 ? p.MaxLength : 32767;
            box.CharacterCasing = p.CharacterCasing;
            box.ReadOnly = p.ReadOnly || (p is RepositoryItemButtonEdit b && b.TextEditStyle != TextEditStyles.Standard);
            if (p.Appearance.Options.UseTextOptions)
                box.TextAlign = p.Appearance.TextOptions.HAlignment == HorzAlignment.Center ? HorizontalAlignment.Center
                    : p.Appearance.TextOptions.HAlignment == HorzAlignment.Far ? HorizontalAlignment.Right : HorizontalAlignment.Left;
        }

        public int SelectionStart { get => MaskBox?.SelectionStart ?? 0; set { if (MaskBox != null) MaskBox.SelectionStart = value; } }
        public int SelectionLength { get => MaskBox?.SelectionLength ?? 0; set { if (MaskBox != null) MaskBox.SelectionLength = value; } }
        public string SelectedText { get => MaskBox?.SelectedText ?? string.Empty; set { if (MaskBox != null) MaskBox.SelectedText = value; } }
        public void Select(int start, int length) => MaskBox?.Select(start, length);
        public void Copy() => MaskBox?.Copy();
        public void Cut() => MaskBox?.Cut();
        public void Paste() => MaskBox?.Paste();
        public void Undo() => MaskBox?.Undo();
        public void DeselectAll() => MaskBox?.DeselectAll();
        public void ScrollToCaret() => MaskBox?.ScrollToCaret();
    }

    public class MemoEdit : TextEdit
    {
        /// <summary>
        /// A memo keeps its scroll bars and size grip as child controls ahead of its text box, so the text box is
        /// Controls(3) (callers reach it there). The stock TextBox draws its own scroll bars, so these stay hidden.
        /// </summary>
        public MemoEdit()
        {
            var parts = new Control[] { new VScrollBar { Visible = false }, new HScrollBar { Visible = false }, new Panel { Visible = false } };
            for (int i = 0; i < parts.Length; i++) { Controls.Add(parts[i]); Controls.SetChildIndex(parts[i], i); }
        }

        /// <summary>
        /// Mono's multiline TextBox takes back the height last set on it when its handle is created, so the memo docks it
        /// again once its controls are created.
        /// </summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            PerformLayout();
        }

        public override string EditorTypeName => "MemoEdit";
        public new RepositoryItemMemoEdit Properties => (RepositoryItemMemoEdit)base.Properties;
        protected override Control CreateInnerControl() => new TextBoxMaskBox { Multiline = true, AcceptsReturn = true, ScrollBars = ScrollBars.Vertical, WordWrap = true };
        public string[] Lines { get => MaskBox.Lines; set => MaskBox.Lines = value; }

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            if (MaskBox != null && base.Properties is RepositoryItemMemoEdit p)
            {
                MaskBox.ScrollBars = p.ScrollBars;
                MaskBox.WordWrap = p.WordWrap;
                MaskBox.AcceptsReturn = p.AcceptsReturn;
                MaskBox.AcceptsTab = p.AcceptsTab;
            }
        }
    }

    public class HyperLinkEdit : TextEdit
    {
        public override string EditorTypeName => "HyperLinkEdit";
        public new RepositoryItemHyperLinkEdit Properties => (RepositoryItemHyperLinkEdit)base.Properties;
        protected override Control CreateInnerControl()
        {
            var link = new LinkLabel { AutoSize = false, TextAlign = ContentAlignment.MiddleLeft };
            link.LinkClicked += (s, e) => ShowBrowser();
            return link;
        }
        public event OpenLinkEventHandler OpenLink;

        /// <summary>Raises OpenLink and, unless a handler did the work, opens the edit value as a link.</summary>
        public void ShowBrowser()
        {
            var args = new OpenLinkEventArgs(EditValue ?? Text);
            OpenLink?.Invoke(this, args);
            Properties.RaiseOpenLink(this, args);
            if (!args.Handled && args.EditValue != null)
            {
                try { Process.Start(Convert.ToString(args.EditValue)); } catch (Exception) { }
            }
        }

        protected override void UpdateInnerControl(object value)
        {
            InnerControl.Text = !string.IsNullOrEmpty(Properties.Caption) ? Properties.Caption : Properties.GetDisplayText(value);
        }
    }

    public class ButtonEdit : TextEdit
    {
        private readonly List<Button> _buttons = new List<Button>();

        public override string EditorTypeName => "ButtonEdit";
        public new RepositoryItemButtonEdit Properties => (RepositoryItemButtonEdit)base.Properties;
        public event ButtonPressedEventHandler ButtonClick;
        public event ButtonPressedEventHandler ButtonPressed;

        /// <summary>True where the stock control shows this button itself (the drop-down arrow of a ComboBox).</summary>
        protected virtual bool IsButtonBuiltIn(EditorButton button) => false;

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            if (!(base.Properties is RepositoryItemButtonEdit p)) return;
            foreach (var b in _buttons) { Controls.Remove(b); b.Dispose(); }
            _buttons.Clear();
            foreach (EditorButton eb in p.Buttons)
            {
                if (!eb.Visible || IsButtonBuiltIn(eb)) continue;
                var btn = new Button
                {
                    Text = eb.Image == null ? eb.DisplayCaption : string.Empty,
                    Image = eb.Image,
                    Enabled = eb.Enabled,
                    Dock = eb.IsLeft ? DockStyle.Left : DockStyle.Right,
                    Width = eb.Width > 0 ? eb.Width : 22,
                    TabStop = false,
                    Tag = eb,
                    FlatStyle = FlatStyle.System,
                };
                btn.MouseDown += (s, e) => { if (e.Button == MouseButtons.Left) PerformPress(eb); };
                btn.Click += (s, e) => PerformClick(eb);
                if (!string.IsNullOrEmpty(eb.ToolTip)) new ToolTip().SetToolTip(btn, eb.ToolTip);
                _buttons.Add(btn);
                Controls.Add(btn);
            }
        }

        protected virtual void PerformPress(EditorButton button)
        {
            var e = new ButtonPressedEventArgs(button);
            ButtonPressed?.Invoke(this, e);
            Properties.RaiseButtonPressed(this, e);
        }

        public void PerformClick(EditorButton button)
        {
            var e = new ButtonPressedEventArgs(button);
            ButtonClick?.Invoke(this, e);
            Properties.RaiseButtonClick(this, e);
        }
    }

    public class PopupBaseEdit : ButtonEdit
    {
        public override string EditorTypeName => "PopupBaseEdit";
        public new RepositoryItemPopupBase Properties => (RepositoryItemPopupBase)base.Properties;
        public event CancelEventHandler QueryPopUp;
        public event CancelEventHandler QueryCloseUp;
        public event CloseUpEventHandler CloseUp;
        public event EventHandler Closed;
        public event EventHandler Popup;

        public virtual bool IsPopupOpen => false;

        /// <summary>Raises QueryPopUp; false when a handler cancels the popup.</summary>
        protected bool RaiseQueryPopUp()
        {
            var e = new CancelEventArgs();
            QueryPopUp?.Invoke(this, e);
            Properties.RaiseQueryPopUp(this, e);
            if (!e.Cancel) { Popup?.Invoke(this, EventArgs.Empty); Properties.RaisePopup(this, EventArgs.Empty); }
            return !e.Cancel;
        }

        protected bool RaiseQueryCloseUp()
        {
            var e = new CancelEventArgs();
            QueryCloseUp?.Invoke(this, e);
            Properties.RaiseQueryCloseUp(this, e);
            return !e.Cancel;
        }

        protected CloseUpEventArgs RaiseCloseUp(object value, bool accept, PopupCloseMode mode)
        {
            var e = new CloseUpEventArgs(value, accept, mode);
            CloseUp?.Invoke(this, e);
            Properties.RaiseCloseUp(this, e);
            Closed?.Invoke(this, EventArgs.Empty);
            Properties.RaiseClosed(this, EventArgs.Empty);
            return e;
        }

        public virtual void ShowPopup() => RaiseQueryPopUp();
        public virtual void ClosePopup() { }
        public virtual void CancelPopup() => ClosePopup();

        protected override void PerformPress(EditorButton button)
        {
            base.PerformPress(button);
            if (button.Kind == ButtonPredefines.Combo) { if (IsPopupOpen) ClosePopup(); else ShowPopup(); }
        }
    }

    public class ComboBoxEdit : PopupBaseEdit
    {
        private bool _filling;

        public ComboBoxEdit()
        {
            var combo = Combo;
            combo.SelectedIndexChanged += (s, e) =>
            {
                if (_filling) return;
                if (!IsSyncing) ChangeEditValue(combo.SelectedItem, false);
                OnSelectedIndexChanged(e);
            };
            combo.TextChanged += (s, e) => { if (!_filling && !IsSyncing && combo.SelectedIndex < 0 && combo.DropDownStyle != ComboBoxStyle.DropDownList) ChangeEditValue(Properties.ParseText(combo.Text), false); };
            combo.DropDown += (s, e) => { if (!RaiseQueryPopUp()) BeginInvoke(new Action(() => combo.DroppedDown = false)); };
            combo.DropDownClosed += (s, e) => { RaiseQueryCloseUp(); RaiseCloseUp(EditValue, true, PopupCloseMode.Normal); };
        }

        public override string EditorTypeName => "ComboBoxEdit";
        public new RepositoryItemComboBox Properties => (RepositoryItemComboBox)base.Properties;
        protected override Control CreateInnerControl() => new ComboBox { IntegralHeight = false, FlatStyle = FlatStyle.Standard };
        protected ComboBox Combo => (ComboBox)InnerControl;
        protected override bool IsButtonBuiltIn(EditorButton button) => button.Kind == ButtonPredefines.Combo;
        public override bool IsPopupOpen => Combo.DroppedDown;
        public override void ShowPopup() => Combo.DroppedDown = true;
        public override void ClosePopup() => Combo.DroppedDown = false;

        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedValueChanged;
        protected virtual void OnSelectedIndexChanged(EventArgs e)
        {
            SelectedIndexChanged?.Invoke(this, e);
            SelectedValueChanged?.Invoke(this, e);
            Properties.RaiseSelectedIndexChanged(this, e);
        }

        public int SelectedIndex
        {
            get => Combo.SelectedIndex;
            set { if (value < Combo.Items.Count) Combo.SelectedIndex = value; }
        }

        public object SelectedItem
        {
            get => Combo.SelectedItem;
            set => EditValue = value;
        }

        /// <summary>The objects the stock combo box lists.</summary>
        protected virtual IEnumerable<object> ListItems => Properties.Items.Where(i => i != null);

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            if (!(base.Properties is RepositoryItemComboBox p) || InnerControl == null) return;
            var combo = Combo;
            combo.DropDownStyle = p.TextEditStyle == TextEditStyles.Standard && !p.ReadOnly ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
            combo.MaxDropDownItems = Math.Max(1, Math.Min(100, p.DropDownRows));
            var items = ListItems.ToList();
            if (!items.SequenceEqual(combo.Items.Cast<object>()))
            {
                _filling = true;
                try
                {
                    combo.BeginUpdate();
                    combo.Items.Clear();
                    combo.Items.AddRange(items.ToArray());
                    combo.EndUpdate();
                }
                finally { _filling = false; }
                UpdateInnerControlSafe();
            }
        }

        private void UpdateInnerControlSafe()
        {
            _filling = true;
            try { UpdateInnerControl(EditValue); } finally { _filling = false; }
        }

        protected override void UpdateInnerControl(object value)
        {
            var combo = Combo;
            int index = IndexOfValue(value);
            if (index >= 0 || value == null) combo.SelectedIndex = index;
            if (index < 0)
            {
                combo.SelectedIndex = -1;
                if (combo.DropDownStyle != ComboBoxStyle.DropDownList) combo.Text = value == null ? string.Empty : Properties.GetDisplayText(value);
            }
        }

        protected virtual int IndexOfValue(object value)
        {
            if (value == null) return -1;
            var combo = Combo;
            int index = combo.Items.IndexOf(value);
            if (index < 0) for (int i = 0; i < combo.Items.Count; i++) if (Equals(Convert.ToString(combo.Items[i]), Convert.ToString(value))) return i;
            return index;
        }

        public override string Text
        {
            get => Combo.Text;
            set
            {
                int index = IndexOfValue(value);
                EditValue = index >= 0 ? Combo.Items[index] : value;
            }
        }
    }

    public class ImageComboBoxEdit : ComboBoxEdit
    {
        public override string EditorTypeName => "ImageComboBoxEdit";
        public new RepositoryItemImageComboBox Properties => (RepositoryItemImageComboBox)base.Properties;
        protected override IEnumerable<object> ListItems => Properties.Items.Where(i => i != null);

        /// <summary>The selected item's value (EditValue is the Value of an ImageComboBoxItem).</summary>
        protected override int IndexOfValue(object value)
        {
            var combo = Combo;
            for (int i = 0; i < combo.Items.Count; i++)
                if (combo.Items[i] is ImageComboBoxItem item && (Equals(item.Value, value) || ReferenceEquals(item, value))) return i;
            return -1;
        }

        public override object EditValue
        {
            get => base.EditValue is ImageComboBoxItem item ? item.Value : base.EditValue;
            set => base.EditValue = value is ImageComboBoxItem item ? item.Value : value;
        }

        public new ImageComboBoxItem SelectedItem
        {
            get => Combo.SelectedItem as ImageComboBoxItem;
            set => EditValue = value?.Value;
        }
    }

    public class LookUpEdit : PopupBaseEdit
    {
        private sealed class Row
        {
            public Row(object value, string text, object data) { Value = value; Text = text; Data = data; }
            public object Value { get; }
            public string Text { get; }
            public object Data { get; }
            public override string ToString() => Text;
        }

        private bool _filling;

        public LookUpEdit()
        {
            var combo = Combo;
            combo.SelectedIndexChanged += (s, e) =>
            {
                if (_filling || IsSyncing) return;
                ChangeEditValue((combo.SelectedItem as Row)?.Value, false);
            };
            combo.DropDown += (s, e) => { if (!RaiseQueryPopUp()) BeginInvoke(new Action(() => combo.DroppedDown = false)); };
            combo.DropDownClosed += (s, e) => { RaiseQueryCloseUp(); RaiseCloseUp(EditValue, true, PopupCloseMode.Normal); };
        }

        public override string EditorTypeName => "LookUpEdit";
        public new RepositoryItemLookUpEdit Properties => (RepositoryItemLookUpEdit)base.Properties;
        protected override Control CreateInnerControl() => new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, IntegralHeight = false };
        private ComboBox Combo => (ComboBox)InnerControl;
        protected override bool IsButtonBuiltIn(EditorButton button) => button.Kind == ButtonPredefines.Combo;
        public override bool IsPopupOpen => Combo.DroppedDown;
        public override void ShowPopup() => Combo.DroppedDown = true;
        public override void ClosePopup() => Combo.DroppedDown = false;
        public int ItemIndex { get => Combo.SelectedIndex; set => Combo.SelectedIndex = value; }

        /// <summary>The data source row of the current value.</summary>
        public object GetSelectedDataRow() => (Combo.SelectedItem as Row)?.Data;
        public object GetColumnValue(string fieldName) => RepositoryItemLookUpEditBase.GetMember(GetSelectedDataRow(), fieldName);
        public object GetColumnValue(LookUpColumnInfo column) => column == null ? null : GetColumnValue(column.FieldName);

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            if (!(base.Properties is RepositoryItemLookUpEdit p) || InnerControl == null) return;
            var rows = p.GetRows().Cast<object>()
                .Select(r => new Row(RepositoryItemLookUpEditBase.GetMember(r, p.EffectiveValueMember), Convert.ToString(RepositoryItemLookUpEditBase.GetMember(r, p.EffectiveDisplayMember)), r))
                .ToArray();
            _filling = true;
            try
            {
                Combo.BeginUpdate();
                Combo.Items.Clear();
                Combo.Items.AddRange(rows);
                Combo.EndUpdate();
                UpdateInnerControl(EditValue);
            }
            finally { _filling = false; }
        }

        protected override void UpdateInnerControl(object value)
        {
            var combo = Combo;
            int index = -1;
            for (int i = 0; i < combo.Items.Count && index < 0; i++)
            {
                var v = ((Row)combo.Items[i]).Value;
                if (Equals(v, value) || value != null && v != null && Convert.ToString(v) == Convert.ToString(value)) index = i;
            }
            combo.SelectedIndex = index;
        }

        public override string Text
        {
            get => Combo.Text;
            set
            {
                var key = Properties.GetKeyValueByDisplayText(value);
                EditValue = key;
            }
        }
    }

    public class PopupContainerEdit : PopupBaseEdit
    {
        private ToolStripDropDown _dropDown;
        private bool _accepted;

        public override string EditorTypeName => "PopupContainerEdit";
        public new RepositoryItemPopupContainerEdit Properties => (RepositoryItemPopupContainerEdit)base.Properties;
        public event QueryResultValueEventHandler QueryResultValue;
        public event QueryDisplayTextEventHandler QueryDisplayText;
        public override bool IsPopupOpen => _dropDown != null && _dropDown.Visible;

        /// <summary>Shows Properties.PopupControl in a drop-down under the editor.</summary>
        public override void ShowPopup()
        {
            var popup = Properties.PopupControl;
            if (popup == null || IsPopupOpen || !RaiseQueryPopUp()) return;
            popup.OwnerEdit = this;
            var host = new ToolStripControlHost(popup) { Margin = Padding.Empty, Padding = Padding.Empty, AutoSize = false, Size = popup.Size };
            _dropDown = new ToolStripDropDown { Padding = Padding.Empty, AutoClose = Properties.CloseOnLostFocus || Properties.CloseOnOuterMouseClick };
            _dropDown.Items.Add(host);
            popup.Visible = true;
            _accepted = true;
            _dropDown.Closing += (s, e) => { if (!RaiseQueryCloseUp()) e.Cancel = true; };
            _dropDown.Closed += (s, e) =>
            {
                host.Control.Parent = null;
                var result = new QueryResultValueEventArgs { Value = EditValue };
                QueryResultValue?.Invoke(this, result);
                Properties.RaiseQueryResultValue(this, result);
                var closeUp = RaiseCloseUp(result.Value, _accepted, _accepted ? PopupCloseMode.Normal : PopupCloseMode.Cancel);
                if (closeUp.AcceptValue) EditValue = closeUp.Value;
                UpdateInnerControl(EditValue);
            };
            _dropDown.Show(this, new Point(0, Height));
        }

        public override void ClosePopup() { _accepted = true; _dropDown?.Close(ToolStripDropDownCloseReason.CloseCalled); }
        public override void CancelPopup() { _accepted = false; _dropDown?.Close(ToolStripDropDownCloseReason.CloseCalled); }

        protected override void UpdateInnerControl(object value)
        {
            var e = new QueryDisplayTextEventArgs(value, value == null ? Properties.NullText : Convert.ToString(value));
            QueryDisplayText?.Invoke(this, e);
            Properties.RaiseQueryDisplayText(this, e);
            InnerControl.Text = e.DisplayText;
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (MaskBox != null && Properties.TextEditStyle != TextEditStyles.Standard)
                MaskBox.Click += (s, a) => { if (!IsPopupOpen) ShowPopup(); };
        }
    }

    /// <summary>The panel a PopupContainerEdit drops down.</summary>
    public class PopupContainerControl : PanelControl
    {
        public PopupContainerControl() { Visible = false; }
        public PopupContainerEdit OwnerEdit { get; set; }
    }

    public class DateEdit : PopupBaseEdit
    {
        public DateEdit()
        {
            Picker.ValueChanged += (s, e) => { if (!IsSyncing) ChangeEditValue(Picker.Value, false); };
            Picker.DropDown += (s, e) => RaiseQueryPopUp();
            Picker.CloseUp += (s, e) => RaiseCloseUp(EditValue, true, PopupCloseMode.Normal);
        }
        public override string EditorTypeName => "DateEdit";
        public new RepositoryItemDateEdit Properties => (RepositoryItemDateEdit)base.Properties;
        protected override Control CreateInnerControl() => new DateTimePicker { Format = DateTimePickerFormat.Short };
        protected DateTimePicker Picker => (DateTimePicker)InnerControl;
        protected override bool IsButtonBuiltIn(EditorButton button) => button.Kind == ButtonPredefines.Combo;
        public DateTime DateTime { get => EditValue is DateTime d ? d : DateTime.MinValue; set => EditValue = value; }

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            if (!(base.Properties is RepositoryItemDateEdit p) || InnerControl == null) return;
            var format = !string.IsNullOrEmpty(p.EditFormat.FormatString) ? p.EditFormat.FormatString : p.DisplayFormat.FormatString;
            if (!string.IsNullOrEmpty(format)) { Picker.Format = DateTimePickerFormat.Custom; Picker.CustomFormat = format.Replace("{0:", "").Replace("}", ""); }
            Picker.Enabled = !p.ReadOnly;
        }

        protected override void UpdateInnerControl(object value)
        {
            if (value is DateTime d && d >= Picker.MinDate && d <= Picker.MaxDate) Picker.Value = d;
            else if (value is string s && DateTime.TryParse(s, out var parsed)) Picker.Value = parsed;
        }
    }

    public class TimeEdit : ButtonEdit
    {
        public TimeEdit()
        {
            var picker = (DateTimePicker)InnerControl;
            picker.ValueChanged += (s, e) => { if (!IsSyncing) ChangeEditValue(picker.Value, false); };
        }
        public override string EditorTypeName => "TimeEdit";
        public new RepositoryItemTimeEdit Properties => (RepositoryItemTimeEdit)base.Properties;
        protected override Control CreateInnerControl() => new DateTimePicker { Format = DateTimePickerFormat.Time, ShowUpDown = true };
        protected override bool IsButtonBuiltIn(EditorButton button) => true;
        public DateTime Time { get => EditValue is DateTime d ? d : DateTime.MinValue; set => EditValue = value; }
        protected override void UpdateInnerControl(object value)
        {
            var picker = (DateTimePicker)InnerControl;
            if (value is DateTime d && d >= picker.MinDate && d <= picker.MaxDate) picker.Value = d;
            else if (value is TimeSpan t) picker.Value = DateTime.Today + t;
        }
    }

    public class SpinEdit : ButtonEdit
    {
        public SpinEdit()
        {
            Spin.ValueChanged += (s, e) => { if (!IsSyncing) ChangeEditValue(Spin.Value, false); };
            EditValue = 0m;
        }
        public override string EditorTypeName => "SpinEdit";
        public new RepositoryItemSpinEdit Properties => (RepositoryItemSpinEdit)base.Properties;
        protected override Control CreateInnerControl() => new NumericUpDown { Minimum = decimal.MinValue, Maximum = decimal.MaxValue };
        protected NumericUpDown Spin => (NumericUpDown)InnerControl;
        protected override bool IsButtonBuiltIn(EditorButton button) => true;
        public decimal Value { get => Convert.ToDecimal(EditValue ?? 0m, CultureInfo.CurrentCulture); set => EditValue = value; }

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            if (!(base.Properties is RepositoryItemSpinEdit p) || InnerControl == null) return;
            bool limited = p.MinValue != 0 || p.MaxValue != 0;
            Spin.Minimum = limited ? p.MinValue : decimal.MinValue;
            Spin.Maximum = limited ? Math.Max(p.MinValue, p.MaxValue) : decimal.MaxValue;
            Spin.Increment = p.Increment;
            Spin.DecimalPlaces = p.IsFloatValue ? 2 : 0;
            Spin.ReadOnly = p.ReadOnly;
        }

        protected override void UpdateInnerControl(object value)
        {
            decimal d;
            try { d = value == null || value is DBNull ? 0m : Convert.ToDecimal(value, CultureInfo.CurrentCulture); } catch (FormatException) { return; }
            Spin.Value = Math.Max(Spin.Minimum, Math.Min(Spin.Maximum, d));
        }
    }

    public class CalcEdit : PopupBaseEdit
    {
        public CalcEdit()
        {
            Spin.ValueChanged += (s, e) => { if (!IsSyncing) ChangeEditValue(Spin.Value, false); };
            EditValue = 0m;
        }
        public override string EditorTypeName => "CalcEdit";
        public new RepositoryItemCalcEdit Properties => (RepositoryItemCalcEdit)base.Properties;
        protected override Control CreateInnerControl() => new NumericUpDown { Minimum = decimal.MinValue, Maximum = decimal.MaxValue, Increment = 0 };
        private NumericUpDown Spin => (NumericUpDown)InnerControl;
        protected override bool IsButtonBuiltIn(EditorButton button) => true;
        public decimal Value { get => Convert.ToDecimal(EditValue ?? 0m, CultureInfo.CurrentCulture); set => EditValue = value; }

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            if (base.Properties is RepositoryItemCalcEdit p && InnerControl != null) { Spin.DecimalPlaces = Math.Max(0, Math.Min(10, p.Precision)); Spin.ReadOnly = p.ReadOnly; }
        }

        protected override void UpdateInnerControl(object value)
        {
            decimal d;
            try { d = value == null || value is DBNull ? 0m : Convert.ToDecimal(value, CultureInfo.CurrentCulture); } catch (FormatException) { return; }
            Spin.Value = d;
        }
    }

    public class CheckEdit : BaseEdit
    {
        public CheckEdit()
        {
            var box = new CheckBox { AutoSize = false, UseVisualStyleBackColor = true };
            SetInnerControl(box);
            box.CheckStateChanged += (s, e) =>
            {
                if (IsSyncing) return;
                var p = Properties;
                ChangeEditValue(box.CheckState == CheckState.Checked ? p.ValueChecked : box.CheckState == CheckState.Unchecked ? p.ValueUnchecked : p.ValueGrayed, false);
            };
            EditValue = false;
            ApplyProperties();
        }

        public override string EditorTypeName => "CheckEdit";
        public new RepositoryItemCheckEdit Properties => (RepositoryItemCheckEdit)base.Properties;
        private CheckBox Box => (CheckBox)InnerControl;

        public event EventHandler CheckedChanged;
        public event EventHandler CheckStateChanged;

        public bool Checked { get => Box.CheckState == CheckState.Checked; set => EditValue = value ? Properties.ValueChecked : Properties.ValueUnchecked; }
        public CheckState CheckState
        {
            get => Box.CheckState;
            set => EditValue = value == CheckState.Checked ? Properties.ValueChecked : value == CheckState.Unchecked ? Properties.ValueUnchecked : Properties.ValueGrayed;
        }

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            if (!(base.Properties is RepositoryItemCheckEdit p) || InnerControl == null) return;
            Box.Text = p.Caption;
            Box.ThreeState = p.AllowGrayed;
            Box.AutoCheck = !p.ReadOnly;
            Box.CheckAlign = p.GlyphAlignment == HorzAlignment.Far ? ContentAlignment.MiddleRight : p.GlyphAlignment == HorzAlignment.Center ? ContentAlignment.MiddleCenter : ContentAlignment.MiddleLeft;
        }

        protected override void UpdateInnerControl(object value)
        {
            var p = Properties;
            CheckState state;
            if (Equals(value, p.ValueChecked) || value is bool b && b && p.ValueChecked is bool) state = CheckState.Checked;
            else if (Equals(value, p.ValueUnchecked) || value is bool b2 && !b2 && p.ValueUnchecked is bool) state = CheckState.Unchecked;
            else state = p.NullStyle == StyleIndeterminate.Checked ? CheckState.Checked : p.NullStyle == StyleIndeterminate.Unchecked ? CheckState.Unchecked : CheckState.Indeterminate;
            Box.CheckState = state;
        }

        protected override void OnEditValueChanged()
        {
            base.OnEditValueChanged();
            CheckedChanged?.Invoke(this, EventArgs.Empty);
            CheckStateChanged?.Invoke(this, EventArgs.Empty);
            Properties.RaiseCheckedChanged(this, EventArgs.Empty);
            Properties.RaiseCheckStateChanged(this, EventArgs.Empty);
        }

        /// <summary>The caption (Properties.Caption).</summary>
        public override string Text { get => Properties.Caption; set => Properties.Caption = value; }
    }

    public class RadioGroup : BaseEdit
    {
        private readonly TableLayoutPanel _panel = new TableLayoutPanel { Margin = Padding.Empty };
        private readonly List<RadioButton> _buttons = new List<RadioButton>();
        private int _selectedIndex = -1;

        public RadioGroup()
        {
            SetInnerControl(_panel);
            ApplyProperties();
        }

        public override string EditorTypeName => "RadioGroup";
        public new RepositoryItemRadioGroup Properties => (RepositoryItemRadioGroup)base.Properties;
        public event EventHandler SelectedIndexChanged;

        public int SelectedIndex
        {
            get => _selectedIndex;
            set => EditValue = value >= 0 && value < Properties.Items.Count ? Properties.Items[value].Value : null;
        }

        protected override void ApplyProperties()
        {
            base.ApplyProperties();
            if (!(base.Properties is RepositoryItemRadioGroup p) || InnerControl == null) return;
            _panel.SuspendLayout();
            _panel.Controls.Clear();
            foreach (var b in _buttons) b.Dispose();
            _buttons.Clear();
            int count = p.Items.Count;
            int columns = p.Columns > 0 ? p.Columns : Math.Max(1, count);
            int rows = Math.Max(1, (count + columns - 1) / columns);
            _panel.ColumnStyles.Clear();
            _panel.RowStyles.Clear();
            _panel.ColumnCount = columns;
            _panel.RowCount = rows;
            for (int c = 0; c < columns; c++) _panel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f / columns));
            for (int r = 0; r < rows; r++) _panel.RowStyles.Add(new RowStyle(SizeType.Percent, 100f / rows));
            for (int i = 0; i < count; i++)
            {
                var item = p.Items[i];
                int index = i;
                var rb = new RadioButton { Text = item.Description, Enabled = item.Enabled && !p.ReadOnly, Dock = DockStyle.Fill, AutoSize = false };
                rb.CheckedChanged += (s, e) => { if (rb.Checked && !IsSyncing) ChangeEditValue(p.Items[index].Value, false); };
                item.EnabledChanged -= OnItemEnabledChanged;
                item.EnabledChanged += OnItemEnabledChanged;
                _buttons.Add(rb);
                _panel.Controls.Add(rb, i % columns, i / columns);
            }
            _panel.ResumeLayout();
            UpdateInnerControl(EditValue);
        }

        /// <summary>An item's Enabled reaches its button at once.</summary>
        private void OnItemEnabledChanged(object sender, EventArgs e)
        {
            var item = (RadioGroupItem)sender;
            int i = Properties.Items.IndexOf(item);
            if (i >= 0 && i < _buttons.Count) _buttons[i].Enabled = item.Enabled && !Properties.ReadOnly;
        }

        protected override void UpdateInnerControl(object value)
        {
            int index = Properties.Items.GetItemIndexByValue(value);
            for (int i = 0; i < _buttons.Count; i++) _buttons[i].Checked = i == index;
            SetSelectedIndex(index);
        }

        protected override void OnEditValueChanged()
        {
            SetSelectedIndex(Properties.Items.GetItemIndexByValue(EditValue));
            base.OnEditValueChanged();
        }

        /// <summary>
        /// SelectedIndexChanged comes only when the index changes: a value set before its item is added leaves the
        /// index at -1 (no event), and adding the item then selects it (the event, with the index of the value).
        /// </summary>
        private void SetSelectedIndex(int index)
        {
            if (index == _selectedIndex) return;
            _selectedIndex = index;
            SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
        }

        public override string Text { get => _selectedIndex >= 0 ? Properties.Items[_selectedIndex].Description : string.Empty; set { } }
    }
}
