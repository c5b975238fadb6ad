// Stand-in for the Telerik.WinControls.UI controls (Telerik.WinControls.UI assembly), each derived from the
// nearest stock WinForms control: RadButton (Button), RadLabel (Label), RadCheckBox (CheckBox), RadTextBox
// (TextBox), RadDateTimePicker (DateTimePicker), RadDropDownList (ComboBox), RadPanel (Panel), RadProgressBar
// (ProgressBar), RadTreeView (TreeView), RadContextMenu (ContextMenuStrip).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI.Data;

namespace Telerik.WinControls.UI
{
    public enum ToggleState { Off, On, Indeterminate }

    public class StateChangedEventArgs : EventArgs
    {
        public StateChangedEventArgs(ToggleState toggleState) { ToggleState = toggleState; }
        public ToggleState ToggleState { get; }
    }
    public delegate void StateChangedEventHandler(object sender, StateChangedEventArgs args);

    public class RadButton : Button, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        public RadButton() { UseVisualStyleBackColor = true; }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public string ThemeName { get; set; }
        public ContentAlignment TextAlignment { get => TextAlign; set => TextAlign = value; }
        public bool DisplayStyleImageOnly { get; set; }
    }

    public class RadLabel : Label, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        public RadLabel() { AutoSize = true; }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public string ThemeName { get; set; }
        public ContentAlignment TextAlignment { get => TextAlign; set => TextAlign = value; }
    }

    public class RadCheckBox : CheckBox, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        public RadCheckBox() { UseVisualStyleBackColor = true; }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public string ThemeName { get; set; }
        public event StateChangedEventHandler ToggleStateChanged;
        public bool IsChecked { get => Checked; set => Checked = value; }
        public ToggleState ToggleState
        {
            get => CheckState == CheckState.Checked ? ToggleState.On : CheckState == CheckState.Indeterminate ? ToggleState.Indeterminate : ToggleState.Off;
            set => CheckState = value == ToggleState.On ? CheckState.Checked : value == ToggleState.Indeterminate ? CheckState.Indeterminate : CheckState.Unchecked;
        }
        protected override void OnCheckStateChanged(EventArgs e) { base.OnCheckStateChanged(e); ToggleStateChanged?.Invoke(this, new StateChangedEventArgs(ToggleState)); }
    }

    public class RadTextBox : TextBox, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public string ThemeName { get; set; }
        public string NullText { get; set; }
    }

    public class RadDateTimePicker : DateTimePicker, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public string ThemeName { get; set; }
        public DateTime? NullableValue { get => Checked || !ShowCheckBox ? Value : (DateTime?)null; set { if (value.HasValue) { Value = value.Value; Checked = true; } else if (ShowCheckBox) Checked = false; } }
        public string NullText { get; set; }
        /// <summary>The date that stands for "no date".</summary>
        public DateTime NullDate { get; set; } = DateTimePicker.MinimumDateTime;
    }

    public class RadPanel : Panel, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public string ThemeName { get; set; }
    }

    public class RadProgressBar : ProgressBar, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public string ThemeName { get; set; }
        /// <summary>The progress value (the stock Value).</summary>
        public int Value1 { get => Value; set => Value = Math.Max(Minimum, Math.Min(Maximum, value)); }
        public int Value2 { get; set; }
        public int ImageIndex { get; set; } = -1;
        public ImageLayout ImageLayout { get; set; }
        public Color SeparatorColor1 { get; set; }
        public Color SeparatorColor2 { get; set; }
        public Color SeparatorColor3 { get; set; }
        public Color SeparatorColor4 { get; set; }
        public bool ShowProgressIndicators { get; set; }
    }

    /// <summary>An item of a drop-down list.</summary>
    public class RadListDataItem
    {
        public RadListDataItem() { }
        public RadListDataItem(string text) { Text = text; }
        public RadListDataItem(string text, object value) { Text = text; Value = value; }
        public string Text { get; set; }
        public object Value { get; set; }
        public object Tag { get; set; }
        public bool Selected { get; set; }
        public Image Image { get; set; }
        public void Dispose() { }
        public override string ToString() => Text;
    }

    public class RadDropDownList : ComboBox, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        public RadDropDownList()
        {
            base.DropDownStyle = ComboBoxStyle.DropDown;
            Items.Changed += (s, e) => { base.Items.Clear(); base.Items.AddRange(Items.Cast<object>().ToArray()); };
        }

        /// <summary>The list's items; the stock combo box shows them.</summary>
        public new RadListDataItemCollection Items { get; } = new RadListDataItemCollection();
        public RootRadElement RootElement { get; } = new RootRadElement();
        public string ThemeName { get; set; }
        public string NullText { get; set; }
        public bool ShowImageInEditorArea { get; set; }
        public bool DropDownAnimationEnabled { get; set; }

        public new RadDropDownStyle DropDownStyle
        {
            get => base.DropDownStyle == ComboBoxStyle.DropDownList ? RadDropDownStyle.DropDownList : RadDropDownStyle.DropDown;
            set => base.DropDownStyle = value == RadDropDownStyle.DropDownList ? ComboBoxStyle.DropDownList : ComboBoxStyle.DropDown;
        }

        public new RadListDataItem SelectedItem { get => base.SelectedItem as RadListDataItem; set => base.SelectedItem = value; }
        public new event PositionChangedEventHandler SelectedIndexChanged;
        protected override void OnSelectedIndexChanged(EventArgs e) { base.OnSelectedIndexChanged(e); SelectedIndexChanged?.Invoke(this, new PositionChangedEventArgs(SelectedIndex)); }
    }

    public class RadMenuItem : RadItem
    {
        public RadMenuItem() { }
        public RadMenuItem(string text) { Text = text; }
        public bool IsChecked { get; set; }
        public bool CheckOnClick { get; set; }
        public string AccessibleName { get; set; }
        public string AccessibleDescription { get; set; }
        public RadItemOwnerCollection Items { get; } = new RadItemOwnerCollection();
        internal ToolStripItem CreateToolStripItem()
        {
            var item = new ToolStripMenuItem(Text, Image) { Enabled = Enabled, Visible = Visibility == ElementVisibility.Visible, Checked = IsChecked, Tag = Tag };
            item.Click += (s, e) => { if (CheckOnClick) IsChecked = !IsChecked; PerformClick(); };
            foreach (var child in Items.OfType<RadMenuItem>()) item.DropDownItems.Add(child.CreateToolStripItem());
            return item;
        }
    }

    public class RadMenuSeparatorItem : RadItem { }

    public class RadItemOwnerCollection : List<RadItem>
    {
        public void AddRange(params RadItem[] items) => base.AddRange(items);
    }

    /// <summary>A context menu of RadMenuItems, shown as a stock ContextMenuStrip.</summary>
    public class RadContextMenu : Component
    {
        public RadContextMenu() { }
        public RadContextMenu(IContainer container) { container?.Add(this); }
        public RadItemOwnerCollection Items { get; } = new RadItemOwnerCollection();
        public string ThemeName { get; set; }
        public event CancelEventHandler DropDownOpening;
        public event EventHandler DropDownClosed;

        public void Show(Control control, Point location)
        {
            var open = new CancelEventArgs();
            DropDownOpening?.Invoke(this, open);
            if (open.Cancel) return;
            var strip = new ContextMenuStrip();
            foreach (var item in Items)
            {
                if (item is RadMenuItem mi) strip.Items.Add(mi.CreateToolStripItem());
                else if (item is RadMenuSeparatorItem) strip.Items.Add(new ToolStripSeparator());
            }
            strip.Closed += (s, e) => { DropDownClosed?.Invoke(this, EventArgs.Empty); strip.BeginInvoke(new Action(strip.Dispose)); };
            strip.Show(control, location);
        }

        public void Show(Point screenLocation)
        {
            var strip = new ContextMenuStrip();
            foreach (var item in Items.OfType<RadMenuItem>()) strip.Items.Add(item.CreateToolStripItem());
            strip.Show(screenLocation);
        }
    }

    public class RadTreeNode : TreeNode
    {
        public RadTreeNode() { Nodes = new RadTreeNodeCollection(base.Nodes); }
        public RadTreeNode(string text) : this() { Text = text; }
        public RadTreeNode(string text, bool expanded) : this(text) { if (expanded) Expand(); }
        public RadTreeNode(string text, Image image) : this(text) { Image = image; }
        public RadTreeNode(string text, Image image, bool expanded) : this(text, expanded) { Image = image; }

        public new RadTreeNodeCollection Nodes { get; }
        public new RadTreeNode Parent => base.Parent as RadTreeNode;
        public bool Expanded { get => IsExpanded; set { if (value) Expand(); else Collapse(); } }
        public object Value { get; set; }
        public bool Selected { get => IsSelected; set { if (value && TreeView != null) TreeView.SelectedNode = this; } }

        private Image _image;
        /// <summary>The node's image, put into the tree view's image list when the node is shown.</summary>
        public Image Image
        {
            get => _image;
            set { _image = value; (TreeView as RadTreeView)?.ApplyImage(this); }
        }
    }

    /// <summary>The child nodes of a tree or node, as RadTreeNodes.</summary>
    public class RadTreeNodeCollection : ICollection<RadTreeNode>
    {
        private readonly TreeNodeCollection _nodes;
        internal RadTreeNodeCollection(TreeNodeCollection nodes) { _nodes = nodes; }
        public int Count => _nodes.Count;
        public bool IsReadOnly => false;
        public RadTreeNode this[int index] => (RadTreeNode)_nodes[index];
        public RadTreeNode this[string name] => _nodes[name] as RadTreeNode;
        public void Add(RadTreeNode node) { _nodes.Add(node); (node.TreeView as RadTreeView)?.ApplyImages(node); }
        public RadTreeNode Add(string text) { var n = new RadTreeNode(text); Add(n); return n; }
        public void Insert(int index, RadTreeNode node) { _nodes.Insert(index, node); (node.TreeView as RadTreeView)?.ApplyImages(node); }
        public void Clear() => _nodes.Clear();
        public bool Contains(RadTreeNode item) => _nodes.Contains(item);
        public void CopyTo(RadTreeNode[] array, int arrayIndex) => _nodes.CopyTo(array, arrayIndex);
        public bool Remove(RadTreeNode item) { bool had = _nodes.Contains(item); if (had) _nodes.Remove(item); return had; }
        public int IndexOf(RadTreeNode node) => _nodes.IndexOf(node);
        public IEnumerator<RadTreeNode> GetEnumerator() => _nodes.Cast<RadTreeNode>().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class RadTreeViewEventArgs : EventArgs
    {
        public RadTreeViewEventArgs(RadTreeNode node) { Node = node; }
        public RadTreeNode Node { get; }
    }
    public delegate void RadTreeViewEventHandler(object sender, RadTreeViewEventArgs e);

    public class RadTreeView : TreeView, ISupportInitialize
    {
        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
        private readonly ImageList _images = new ImageList { ColorDepth = ColorDepth.Depth32Bit };
        private readonly Dictionary<Image, int> _imageIndexes = new Dictionary<Image, int>();

        public RadTreeView()
        {
            Nodes = new RadTreeNodeCollection(base.Nodes);
            ImageList = _images;
        }

        public new RadTreeNodeCollection Nodes { get; }
        public RootRadElement RootElement { get; } = new RootRadElement();
        public string ThemeName { get; set; }
        public new RadTreeNode SelectedNode { get => base.SelectedNode as RadTreeNode; set => base.SelectedNode = value; }
        public int SpacingBetweenNodes { get; set; }
        public bool AllowEdit { get => LabelEdit; set => LabelEdit = value; }

        public new event RadTreeViewEventHandler NodeMouseDoubleClick;
        public new event RadTreeViewEventHandler NodeMouseClick;
        public event RadTreeViewEventHandler SelectedNodeChanged;

        protected override void OnNodeMouseDoubleClick(TreeNodeMouseClickEventArgs e) { base.OnNodeMouseDoubleClick(e); NodeMouseDoubleClick?.Invoke(this, new RadTreeViewEventArgs(e.Node as RadTreeNode)); }
        protected override void OnNodeMouseClick(TreeNodeMouseClickEventArgs e) { base.OnNodeMouseClick(e); NodeMouseClick?.Invoke(this, new RadTreeViewEventArgs(e.Node as RadTreeNode)); }
        protected override void OnAfterSelect(TreeViewEventArgs e) { base.OnAfterSelect(e); SelectedNodeChanged?.Invoke(this, new RadTreeViewEventArgs(e.Node as RadTreeNode)); }

        /// <summary>Scrolls the node into view.</summary>
        public void BringIntoView(RadTreeNode node) => node?.EnsureVisible();

        internal void ApplyImage(RadTreeNode node)
        {
            if (node.Image == null) { node.ImageIndex = node.SelectedImageIndex = -1; return; }
            // Mono's ImageList cannot look an image up, so the indexes are kept here.
            if (!_imageIndexes.TryGetValue(node.Image, out int index)) { _images.Images.Add(node.Image); index = _images.Images.Count - 1; _imageIndexes[node.Image] = index; }
            node.ImageIndex = node.SelectedImageIndex = index;
        }

        internal void ApplyImages(RadTreeNode node)
        {
            ApplyImage(node);
            foreach (RadTreeNode child in node.Nodes) ApplyImages(child);
        }
    }
}

namespace Telerik.WinControls.UI.Data
{
    public class PositionChangedEventArgs : EventArgs
    {
        public PositionChangedEventArgs(int position) { Position = position; }
        public int Position { get; }
    }
    public delegate void PositionChangedEventHandler(object sender, PositionChangedEventArgs e);
}
