// Stand-in for the Telerik.WinControls element model (Telerik.WinControls assembly): RadObject/RadProperty
// values, RadElement trees with Children, and the dock layout panel. An element is shown by building stock
// WinForms controls for it (BuildControl): a panel holding its children, or the stock control that a leaf
// element stands for (text box, button).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.Layouts;

namespace Telerik.WinControls
{
    public enum ElementVisibility { Visible, Hidden, Collapsed }
    public enum RadDropDownStyle { DropDown, DropDownList }

    /// <summary>A named value slot of a RadObject.</summary>
    public sealed class RadProperty
    {
        private RadProperty(string name, Type propertyType, Type ownerType, object defaultValue) { Name = name; PropertyType = propertyType; OwnerType = ownerType; DefaultValue = defaultValue; }
        public string Name { get; }
        public Type PropertyType { get; }
        public Type OwnerType { get; }
        public object DefaultValue { get; }
        public static RadProperty Register(string name, Type propertyType, Type ownerType, object defaultValue) => new RadProperty(name, propertyType, ownerType, defaultValue);
        public override string ToString() => Name;
    }

    public class RadPropertyChangedEventArgs : EventArgs
    {
        public RadPropertyChangedEventArgs(RadProperty property, object oldValue, object newValue) { Property = property; OldValue = oldValue; NewValue = newValue; }
        public RadProperty Property { get; }
        public object OldValue { get; }
        public object NewValue { get; }
    }

    public class RadPropertyChangingEventArgs : EventArgs
    {
        public RadPropertyChangingEventArgs(RadProperty property, object oldValue, object newValue) { Property = property; OldValue = oldValue; NewValue = newValue; }
        public RadProperty Property { get; }
        public object OldValue { get; }
        public object NewValue { get; set; }
        public bool Cancel { get; set; }
    }

    public class RadObject : IDisposable
    {
        private readonly Dictionary<RadProperty, object> _values = new Dictionary<RadProperty, object>();

        public object GetValue(RadProperty property) => _values.TryGetValue(property, out var v) ? v : property.DefaultValue;

        public void SetValue(RadProperty property, object value)
        {
            var old = GetValue(property);
            var changing = new RadPropertyChangingEventArgs(property, old, value);
            OnPropertyChanging(changing);
            if (changing.Cancel) return;
            _values[property] = changing.NewValue;
            if (!Equals(old, changing.NewValue)) OnPropertyChanged(new RadPropertyChangedEventArgs(property, old, changing.NewValue));
        }

        protected virtual void OnPropertyChanging(RadPropertyChangingEventArgs args) { }
        protected virtual void OnPropertyChanged(RadPropertyChangedEventArgs e) { }

        public bool IsDisposed { get; private set; }
        public void Dispose()
        {
            if (IsDisposed) return;
            IsDisposed = true;
            DisposeManagedResources();
        }
        protected virtual void DisposeManagedResources() { }
    }

    public class RadElementCollection : IEnumerable<RadElement>
    {
        private readonly List<RadElement> _items = new List<RadElement>();
        private readonly RadElement _owner;
        internal RadElementCollection(RadElement owner) { _owner = owner; }
        public int Count => _items.Count;
        public RadElement this[int index] => _items[index];
        public void Add(RadElement element) { element.Parent = _owner; _items.Add(element); _owner.OnChildrenChanged(); }
        public void Insert(int index, RadElement element) { element.Parent = _owner; _items.Insert(index, element); _owner.OnChildrenChanged(); }
        public bool Remove(RadElement element) { bool r = _items.Remove(element); if (r) { element.Parent = null; _owner.OnChildrenChanged(); } return r; }
        public void Clear() { foreach (var e in _items) e.Parent = null; _items.Clear(); _owner.OnChildrenChanged(); }
        public bool Contains(RadElement element) => _items.Contains(element);
        public int IndexOf(RadElement element) => _items.IndexOf(element);
        public IEnumerator<RadElement> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>A visual element. Telerik builds each element by InitializeFields and then CreateChildElements.</summary>
    public class RadElement : RadObject
    {
        public static readonly RadProperty TextProperty = RadProperty.Register("Text", typeof(string), typeof(RadElement), string.Empty);
        public static readonly RadProperty VisibilityProperty = RadProperty.Register("Visibility", typeof(ElementVisibility), typeof(RadElement), ElementVisibility.Visible);
        public static readonly RadProperty EnabledProperty = RadProperty.Register("Enabled", typeof(bool), typeof(RadElement), true);
        public static readonly RadProperty RightToLeftProperty = RadProperty.Register("RightToLeft", typeof(bool), typeof(RadElement), false);

        private Control _control;

        public RadElement()
        {
            Children = new RadElementCollection(this);
            InitializeFields();
            CreateChildElements();
        }

        public RadElementCollection Children { get; }
        public RadElement Parent { get; internal set; }
        public string Name { get; set; } = string.Empty;
        public object Tag { get; set; }
        public Padding Margin { get; set; }
        public Padding Padding { get; set; }
        public Size MinSize { get; set; }
        public Size MaxSize { get; set; }
        public ContentAlignment Alignment { get; set; } = ContentAlignment.MiddleLeft;
        public Font Font { get; set; }
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BackColor { get; set; } = Color.Empty;
        public string ToolTipText { get; set; }
        public bool ShouldHandleMouseInput { get; set; }
        public bool NotifyParentOnMouseInput { get; set; }
        public bool StretchHorizontally { get; set; } = true;
        public bool StretchVertically { get; set; } = true;

        public virtual string Text { get => (string)GetValue(TextProperty) ?? string.Empty; set => SetValue(TextProperty, value ?? string.Empty); }
        public ElementVisibility Visibility { get => (ElementVisibility)GetValue(VisibilityProperty); set => SetValue(VisibilityProperty, value); }
        public bool Enabled { get => (bool)GetValue(EnabledProperty); set => SetValue(EnabledProperty, value); }
        public bool RightToLeft { get => (bool)GetValue(RightToLeftProperty); set => SetValue(RightToLeftProperty, value); }

        /// <summary>The type whose theme settings this element takes.</summary>
        protected virtual Type ThemeEffectiveType => GetType();

        public event EventHandler Click;
        public event EventHandler DoubleClick;
        public virtual void PerformClick() => OnClick(EventArgs.Empty);
        protected virtual void OnClick(EventArgs e) => Click?.Invoke(this, e);
        protected virtual void OnDoubleClick(EventArgs e) => DoubleClick?.Invoke(this, e);

        protected virtual void InitializeFields() { }
        protected virtual void CreateChildElements() { }
        internal void OnChildrenChanged() { if (_control != null) RebuildChildren(); }

        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (_control == null) return;
            if (e.Property == TextProperty && ShowsTextInControl && _control.Text != Text) _control.Text = Text;
            else if (e.Property == VisibilityProperty) _control.Visible = Visibility == ElementVisibility.Visible;
            else if (e.Property == EnabledProperty) _control.Enabled = Enabled;
        }

        /// <summary>True where the stock control shows Text (a text box, a button).</summary>
        protected virtual bool ShowsTextInControl => false;

        /// <summary>The stock control that shows this element (built once).</summary>
        public Control BuildControl()
        {
            if (_control != null) return _control;
            _control = CreateStockControl();
            _control.Visible = Visibility == ElementVisibility.Visible;
            _control.Enabled = Enabled;
            if (!Margin.Equals(Padding.Empty)) _control.Margin = Margin;
            if (Font != null) _control.Font = Font;
            if (!ForeColor.IsEmpty) _control.ForeColor = ForeColor;
            if (ShowsTextInControl) _control.Text = Text;
            _control.Click += (s, e) => OnClick(e);
            _control.DoubleClick += (s, e) => OnDoubleClick(e);
            RebuildChildren();
            return _control;
        }

        public Control Control => _control;

        protected virtual Control CreateStockControl() => new Panel { Height = 22 };

        /// <summary>Puts the children's controls into this element's control.</summary>
        protected virtual void RebuildChildren()
        {
            if (_control == null || !(_control is Panel)) return;
            _control.SuspendLayout();
            _control.Controls.Clear();
            var children = Children.Where(c => c.Visibility != ElementVisibility.Collapsed).ToList();
            for (int i = children.Count - 1; i >= 0; i--)
            {
                var c = children[i].BuildControl();
                c.Dock = DockFor(children[i], i == children.Count - 1);
                _control.Controls.Add(c);
            }
            _control.ResumeLayout();
        }

        protected virtual DockStyle DockFor(RadElement child, bool isLast) => DockStyle.Fill;
    }

    /// <summary>An element that can be clicked (menu items, buttons).</summary>
    public class RadItem : RadElement
    {
        public Image Image { get; set; }
    }

    public class RootRadElement : RadElement { }

    public class RadImageShape
    {
        public Image Image { get; set; }
        public Padding Margins { get; set; }
    }

    /// <summary>One value of a theme (a colour, an image...).</summary>
    public class PropertySetting
    {
        public PropertySetting() { }
        public PropertySetting(string name, object value) { Name = name; Value = value; }
        public string Name { get; set; }
        public object Value { get; set; }
    }

    public class StyleRepository
    {
        public string Key { get; set; }
        public List<PropertySetting> Settings { get; } = new List<PropertySetting>();
    }

    public class Theme
    {
        public Theme() { }
        public Theme(string name) { Name = name; }
        public string Name { get; set; }
        public List<StyleRepository> Repositories { get; } = new List<StyleRepository>();
    }

    public static class ThemeResolutionService
    {
        private static readonly Dictionary<string, Theme> Themes = new Dictionary<string, Theme>();
        public static string ApplicationThemeName { get; set; } = string.Empty;
        public static Theme GetTheme(string themeName) => themeName != null && Themes.TryGetValue(themeName, out var t) ? t : null;
        public static void RegisterTheme(Theme theme) { if (theme?.Name != null) Themes[theme.Name] = theme; }
    }
}

namespace Telerik.WinControls.Layouts
{
    public enum Dock { Left, Top, Right, Bottom }

    public class LayoutPanel : RadElement { }

    /// <summary>Docks each child to the side its DockProperty names; the last child fills the rest when LastChildFill.</summary>
    public class DockLayoutPanel : LayoutPanel
    {
        public static readonly RadProperty DockProperty = RadProperty.Register("Dock", typeof(Dock), typeof(DockLayoutPanel), Dock.Left);
        public bool LastChildFill { get; set; } = true;

        protected override DockStyle DockFor(RadElement child, bool isLast)
        {
            if (isLast && LastChildFill) return DockStyle.Fill;
            switch ((Dock)child.GetValue(DockProperty))
            {
                case Dock.Top: return DockStyle.Top;
                case Dock.Right: return DockStyle.Right;
                case Dock.Bottom: return DockStyle.Bottom;
                default: return DockStyle.Left;
            }
        }
    }

    public class StackLayoutPanel : LayoutPanel
    {
        public Orientation Orientation { get; set; } = Orientation.Horizontal;
        protected override DockStyle DockFor(RadElement child, bool isLast) => Orientation == Orientation.Horizontal ? DockStyle.Left : DockStyle.Top;
    }
}

namespace Telerik.WinControls.Primitives
{
    public class BasePrimitive : RadElement { }
    public class TextPrimitive : BasePrimitive { protected override bool ShowsTextInControl => true; protected override Control CreateStockControl() => new Label { AutoSize = true }; }
    public class ImagePrimitive : BasePrimitive
    {
        public Image Image { get; set; }
        protected override Control CreateStockControl() => new PictureBox { Image = Image, SizeMode = PictureBoxSizeMode.AutoSize };
    }
    public class FillPrimitive : BasePrimitive { }
    public class BorderPrimitive : BasePrimitive { }
}
