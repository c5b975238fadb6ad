// Stand-in for DevExpress.XtraTreeList (DevExpress.XtraTreeList assembly): TreeList on the stock TreeView.
// A bound TreeList makes one node per data source row, showing the visible columns' values; a node gives
// back its row's values by field name or column.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraTreeList.Columns;
using DevExpress.XtraTreeList.Nodes;

namespace DevExpress.XtraTreeList
{
    public enum TreeListState { Regular, Editing, ColumnDragging, ColumnSizing, NodeDragging, Design }
    public enum HitInfoType { None, Empty, Cell, Column, ColumnEdge, Button, StateImage, SelectImage, RowIndicator, Row, Box, VScrollBar, HScrollBar }

    public class TreeListOptionsView
    {
        internal event EventHandler Changed;
        private bool _showCheckBoxes, _showRoot = true, _showIndicator = true;
        public bool ShowCheckBoxes { get => _showCheckBoxes; set { _showCheckBoxes = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ShowRoot { get => _showRoot; set { _showRoot = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ShowIndicator { get => _showIndicator; set { _showIndicator = value; Changed?.Invoke(this, EventArgs.Empty); } }
        public bool ShowColumns { get; set; } = true;
        public bool ShowHorzLines { get; set; } = true;
        public bool ShowVertLines { get; set; } = true;
    }

    public class TreeListOptionsBehavior
    {
        public bool Editable { get; set; } = true;
        public bool DragNodes { get; set; }
    }

    public class GetSelectImageEventArgs : EventArgs
    {
        public GetSelectImageEventArgs(TreeListNode node, bool focusedNode) { Node = node; FocusedNode = focusedNode; }
        public TreeListNode Node { get; }
        public bool FocusedNode { get; }
        public int NodeImageIndex { get; set; } = -1;
    }
    public delegate void GetSelectImageEventHandler(object sender, GetSelectImageEventArgs e);

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(TreeListNode node) { Node = node; }
        public TreeListNode Node { get; }
    }
    public delegate void NodeEventHandler(object sender, NodeEventArgs e);

    public class FocusedNodeChangedEventArgs : NodeEventArgs
    {
        public FocusedNodeChangedEventArgs(TreeListNode oldNode, TreeListNode node) : base(node) { OldNode = oldNode; }
        public TreeListNode OldNode { get; }
    }
    public delegate void FocusedNodeChangedEventHandler(object sender, FocusedNodeChangedEventArgs e);

    public class TreeListHitInfo
    {
        public HitInfoType HitInfoType { get; internal set; }
        public TreeListNode Node { get; internal set; }
        public TreeListColumn Column { get; internal set; }
        public Point MousePoint { get; internal set; }
    }

    public class TreeList : TreeView, ISupportInitialize
    {
        private object _dataSource;
        private int _initCount;
        private TreeListColumn _focusedColumn;

        public TreeList()
        {
            Columns = new TreeListColumnCollection(this);
            OptionsView.Changed += (s, e) => ApplyOptions();
            HideSelection = false;
            FullRowSelect = true;
        }

        public TreeListColumnCollection Columns { get; }
        public TreeListOptionsView OptionsView { get; } = new TreeListOptionsView();
        public TreeListOptionsBehavior OptionsBehavior { get; } = new TreeListOptionsBehavior();
        public RepositoryItemCollection RepositoryItems { get; } = new RepositoryItemCollection();
        public UserLookAndFeel LookAndFeel { get; } = new UserLookAndFeel();
        public TreeListState State => TreeListState.Regular;
        public string KeyFieldName { get; set; } = "ID";
        public string ParentFieldName { get; set; } = "ParentID";

        /// <summary>The images of the nodes; GetSelectImage picks one per node.</summary>
        public object SelectImageList
        {
            get => ImageList;
            set => ImageList = value as ImageList;
        }

        public event GetSelectImageEventHandler GetSelectImage;
        public event FocusedNodeChangedEventHandler FocusedNodeChanged;
        public new event NodeEventHandler AfterExpand;
        public new event NodeEventHandler AfterCollapse;

        public object DataSource
        {
            get => _dataSource;
            set { _dataSource = value; if (_initCount == 0) PopulateNodes(); }
        }

        public TreeListNode FocusedNode
        {
            get => SelectedNode as TreeListNode;
            set => SelectedNode = value;
        }

        public TreeListColumn FocusedColumn
        {
            get => _focusedColumn ?? Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).FirstOrDefault();
            set => _focusedColumn = value;
        }

        public TreeListColumn GetColumnByVisibleIndex(int visibleIndex) => Columns.FirstOrDefault(c => c.Visible && c.VisibleIndex == visibleIndex);
        public new TreeListNode GetNodeAt(Point pt) => base.GetNodeAt(pt) as TreeListNode;
        public new TreeListNode GetNodeAt(int x, int y) => base.GetNodeAt(x, y) as TreeListNode;

        public TreeListHitInfo CalcHitInfo(Point pt)
        {
            var ht = HitTest(pt);
            var info = new TreeListHitInfo { MousePoint = pt, Node = ht.Node as TreeListNode };
            switch (ht.Location)
            {
                case TreeViewHitTestLocations.Label: info.HitInfoType = HitInfoType.Cell; info.Column = FocusedColumn; break;
                case TreeViewHitTestLocations.Image: info.HitInfoType = HitInfoType.SelectImage; break;
                case TreeViewHitTestLocations.StateImage: info.HitInfoType = HitInfoType.StateImage; break;
                case TreeViewHitTestLocations.PlusMinus: info.HitInfoType = HitInfoType.Button; break;
                case TreeViewHitTestLocations.RightOfLabel: case TreeViewHitTestLocations.Indent: info.HitInfoType = info.Node != null ? HitInfoType.Row : HitInfoType.Empty; break;
                default: info.HitInfoType = info.Node != null ? HitInfoType.Row : HitInfoType.Empty; break;
            }
            return info;
        }

        public void BeginInit() => _initCount++;
        public void EndInit() { if (_initCount > 0 && --_initCount == 0) { ApplyOptions(); PopulateNodes(); } }
        public void ForceInitialize() { ApplyOptions(); PopulateNodes(); }
        public void RefreshDataSource() => PopulateNodes();
        public void ExpandAll() => base.ExpandAll();
        public void CollapseAll() => base.CollapseAll();

        private void ApplyOptions()
        {
            CheckBoxes = OptionsView.ShowCheckBoxes;
            ShowRootLines = OptionsView.ShowRoot;
            ShowPlusMinus = OptionsView.ShowRoot;
        }

        internal void OnColumnsChanged() { if (_initCount == 0) RefreshNodeTexts(Nodes); }

        /// <summary>One root node per row of the data source.</summary>
        private void PopulateNodes()
        {
            BeginUpdate();
            try
            {
                Nodes.Clear();
                object source = _dataSource;
                if (source is IListSource ls) source = ls.GetList();
                if (source is IEnumerable rows && !(source is string))
                    foreach (var row in rows) Nodes.Add(new TreeListNode(this, row));
            }
            finally { EndUpdate(); }
        }

        private void RefreshNodeTexts(TreeNodeCollection nodes)
        {
            foreach (TreeNode n in nodes)
            {
                if (n is TreeListNode tn) tn.RefreshText();
                RefreshNodeTexts(n.Nodes);
            }
        }

        public TreeListNode AppendNode(object nodeData, TreeListNode parentNode)
        {
            var node = new TreeListNode(this, nodeData);
            if (parentNode != null) parentNode.Nodes.Add(node); else Nodes.Add(node);
            return node;
        }

        internal int RaiseGetSelectImage(TreeListNode node)
        {
            var e = new GetSelectImageEventArgs(node, node == FocusedNode);
            GetSelectImage?.Invoke(this, e);
            return e.NodeImageIndex;
        }

        private void UpdateImage(TreeNode node)
        {
            if (GetSelectImage == null || !(node is TreeListNode tn)) return;
            int index = RaiseGetSelectImage(tn);
            if (index >= 0) { node.ImageIndex = index; node.SelectedImageIndex = index; }
        }

        protected override void OnAfterExpand(TreeViewEventArgs e)
        {
            base.OnAfterExpand(e);
            UpdateImage(e.Node);
            AfterExpand?.Invoke(this, new NodeEventArgs(e.Node as TreeListNode));
        }

        protected override void OnAfterCollapse(TreeViewEventArgs e)
        {
            base.OnAfterCollapse(e);
            UpdateImage(e.Node);
            AfterCollapse?.Invoke(this, new NodeEventArgs(e.Node as TreeListNode));
        }

        private TreeListNode _lastFocused;
        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            UpdateImage(e.Node);
            if (_lastFocused != null) UpdateImage(_lastFocused);
            var old = _lastFocused;
            _lastFocused = e.Node as TreeListNode;
            FocusedNodeChanged?.Invoke(this, new FocusedNodeChangedEventArgs(old, _lastFocused));
        }
    }
}

namespace DevExpress.XtraTreeList.Columns
{
    public class OptionsColumn
    {
        public bool AllowEdit { get; set; } = true;
        public bool ReadOnly { get; set; }
        public bool AllowSort { get; set; } = true;
    }

    public class TreeListColumn : Component
    {
        private string _caption = string.Empty, _fieldName = string.Empty;
        private bool _visible;
        private int _visibleIndex = -1;
        internal TreeList Owner { get; set; }
        private void Changed() => Owner?.OnColumnsChanged();
        public string Name { get; set; } = string.Empty;
        public string Caption { get => _caption; set { _caption = value; Changed(); } }
        public string FieldName { get => _fieldName; set { _fieldName = value ?? string.Empty; Changed(); } }
        public bool Visible { get => _visible; set { _visible = value; if (value && _visibleIndex < 0) _visibleIndex = 0; Changed(); } }
        public int VisibleIndex { get => _visibleIndex; set { _visibleIndex = value; _visible = value >= 0; Changed(); } }
        public int Width { get; set; } = 75;
        public OptionsColumn OptionsColumn { get; } = new OptionsColumn();
        public RepositoryItem ColumnEdit { get; set; }
        public int AbsoluteIndex => Owner?.Columns.IndexOf(this) ?? -1;
        public TreeList TreeList => Owner;
    }

    public class TreeListColumnCollection : System.Collections.ObjectModel.Collection<TreeListColumn>
    {
        private readonly TreeList _owner;
        internal TreeListColumnCollection(TreeList owner) { _owner = owner; }
        public TreeListColumn this[string fieldName] => this.FirstOrDefault(c => c.FieldName == fieldName);
        public TreeListColumn ColumnByFieldName(string fieldName) => this[fieldName];
        public void AddRange(TreeListColumn[] columns) { foreach (var c in columns) Add(c); }
        public TreeListColumn AddField(string fieldName) { var c = new TreeListColumn { FieldName = fieldName, Caption = fieldName }; Add(c); return c; }
        protected override void InsertItem(int index, TreeListColumn item) { item.Owner = _owner; base.InsertItem(index, item); _owner.OnColumnsChanged(); }
    }
}

namespace DevExpress.XtraTreeList.Nodes
{
    /// <summary>A node that holds a data row and shows its visible column values.</summary>
    public class TreeListNode : TreeNode
    {
        private readonly TreeList _owner;
        public TreeListNode(TreeList owner, object data) { _owner = owner; Data = data; RefreshText(); }

        public object Data { get; }
        public int SelectImageIndex { get => SelectedImageIndex; set => SelectedImageIndex = value; }
        public int ImageIndex2 { get => ImageIndex; set => ImageIndex = value; }
        public TreeList TreeList => _owner;
        public int Id => Index;
        public bool Expanded { get => IsExpanded; set { if (value) Expand(); else Collapse(); } }
        public bool HasChildren => Nodes.Count > 0;
        public new TreeListNode ParentNode => Parent as TreeListNode;
        public new TreeListNode NextNode => base.NextNode as TreeListNode;
        public new TreeListNode PrevNode => base.PrevNode as TreeListNode;

        public object this[object columnId] { get => GetValue(columnId); set => SetValue(columnId, value); }

        /// <summary>The row's value for a field name, a TreeListColumn or a column index.</summary>
        public object GetValue(object columnId)
        {
            var field = FieldOf(columnId);
            if (Data == null || field == null) return null;
            return TypeDescriptor.GetProperties(Data).Find(field, true)?.GetValue(Data);
        }

        public void SetValue(object columnId, object value)
        {
            var field = FieldOf(columnId);
            if (Data == null || field == null) return;
            TypeDescriptor.GetProperties(Data).Find(field, true)?.SetValue(Data, value);
            RefreshText();
        }

        public string GetDisplayText(object columnId) => Convert.ToString(GetValue(columnId));

        private string FieldOf(object columnId)
        {
            switch (columnId)
            {
                case TreeListColumn c: return c.FieldName;
                case string s: return s;
                case int i: return _owner != null && i >= 0 && i < _owner.Columns.Count ? _owner.Columns[i].FieldName : null;
                default: return null;
            }
        }

        internal void RefreshText()
        {
            if (_owner == null) return;
            var visible = _owner.Columns.Where(c => c.Visible).OrderBy(c => c.VisibleIndex).ToList();
            Text = visible.Count == 0 ? Convert.ToString(Data) : string.Join("  |  ", visible.Select(c => GetDisplayText(c)));
        }
    }
}
