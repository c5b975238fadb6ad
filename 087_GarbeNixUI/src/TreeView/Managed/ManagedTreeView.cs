namespace GarbeNix.UI.TreeView.Managed
{
    using System;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// A light, owner-drawn tree over a <see cref="ManagedTreeNodeCollection"/>: the collection
    /// flattens the expanded nodes, and the view draws one row per visible node, indented by level,
    /// with a +/- box for nodes that have children. Clicking the box (or double-clicking the row)
    /// expands or collapses the node; clicking a row selects it.
    /// </summary>
    public class ManagedTreeView : Control
    {
        private const int IndentWidth = 16;
        private const int BoxSize = 9;

        private readonly HScrollBar _hScrollBar;
        private readonly VScrollBar _vScrollBar;
        private ManagedTreeNode _selectedNode;

        public ManagedTreeView()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint | ControlStyles.Selectable, true);
            BackColor = SystemColors.Window;
            Nodes = new ManagedTreeNodeCollection(this) { IndentChars = 2 };

            _vScrollBar = new VScrollBar { Dock = DockStyle.Right };
            _hScrollBar = new HScrollBar { Dock = DockStyle.Bottom };
            _vScrollBar.ValueChanged += (s, e) => Invalidate();
            _hScrollBar.ValueChanged += (s, e) => Invalidate();
            Controls.Add(_vScrollBar);
            Controls.Add(_hScrollBar);
        }

        public event EventHandler<ManagedTreeNodeEventArgs> NodeCollapsed;

        public event EventHandler<ManagedTreeNodeEventArgs> NodeExpanded;

        public ManagedTreeNodeCollection Nodes { get; private set; }

        public ManagedTreeNode SelectedNode
        {
            get { return _selectedNode; }
            set
            {
                if (_selectedNode != null)
                {
                    _selectedNode.Selected = false;
                }

                _selectedNode = value;
                if (_selectedNode != null)
                {
                    _selectedNode.Selected = true;
                }

                Invalidate();
            }
        }

        protected HScrollBar HScrollBar
        {
            get { return _hScrollBar; }
        }

        protected VScrollBar VScrollBar
        {
            get { return _vScrollBar; }
        }

        private int RowHeight
        {
            get { return Font.Height + 2; }
        }

        public void Collapse(ManagedTreeNode node)
        {
            if (node == null || !node.IsExpanded)
            {
                return;
            }

            node.Collapse();
            Nodes.Modified();
            OnNodeCollapsed(new ManagedTreeNodeEventArgs(node));
            Invalidate();
        }

        public void Expand(ManagedTreeNode node)
        {
            if (node == null || node.IsExpanded || node.Count == 0)
            {
                return;
            }

            node.Expand();
            Nodes.Modified();
            OnNodeExpanded(new ManagedTreeNodeEventArgs(node));
            Invalidate();
        }

        protected virtual void OnNodeCollapsed(ManagedTreeNodeEventArgs e)
        {
            var handler = NodeCollapsed;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        protected virtual void OnNodeExpanded(ManagedTreeNodeEventArgs e)
        {
            var handler = NodeExpanded;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            ManagedTreeNode node = NodeAt(e.Location);
            if (node == null)
            {
                return;
            }

            int boxLeft = node.Level * IndentWidth - _hScrollBar.Value;
            if (node.Count > 0 && e.X >= boxLeft && e.X < boxLeft + IndentWidth)
            {
                Toggle(node);
            }
            else
            {
                SelectedNode = node;
            }
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            ManagedTreeNode node = NodeAt(e.Location);
            if (node != null && node.Count > 0)
            {
                Toggle(node);
            }
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            int value = _vScrollBar.Value - Math.Sign(e.Delta) * 3;
            _vScrollBar.Value = Math.Max(_vScrollBar.Minimum, Math.Min(value, Math.Max(_vScrollBar.Minimum, _vScrollBar.Maximum - _vScrollBar.LargeChange + 1)));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int count = Nodes.VisibleCount;
            int rowHeight = RowHeight;
            int rows = Math.Max(1, (ClientSize.Height - _hScrollBar.Height) / rowHeight);
            float charWidth = e.Graphics.MeasureString("M", Font).Width;

            _vScrollBar.Maximum = Math.Max(0, count - 1);
            _vScrollBar.LargeChange = rows;
            _hScrollBar.Maximum = Math.Max(0, (int)(Nodes.MaxTextWidth * charWidth) + IndentWidth * 2);
            _hScrollBar.LargeChange = Math.Max(1, ClientSize.Width - _vScrollBar.Width);

            int first = _vScrollBar.Value;
            for (int i = first; i < count && i < first + rows + 1; i++)
            {
                ManagedTreeNode node = Nodes[i];
                int top = (i - first) * rowHeight;
                int left = node.Level * IndentWidth - _hScrollBar.Value;
                if (node.Count > 0)
                {
                    var box = new Rectangle(left + (IndentWidth - BoxSize) / 2, top + (rowHeight - BoxSize) / 2, BoxSize - 1, BoxSize - 1);
                    e.Graphics.DrawRectangle(SystemPens.ControlDark, box);
                    int middleY = box.Top + box.Height / 2;
                    e.Graphics.DrawLine(SystemPens.ControlText, box.Left + 2, middleY, box.Right - 2, middleY);
                    if (!node.IsExpanded)
                    {
                        int middleX = box.Left + box.Width / 2;
                        e.Graphics.DrawLine(SystemPens.ControlText, middleX, box.Top + 2, middleX, box.Bottom - 2);
                    }
                }

                float textLeft = left + IndentWidth;
                if (node.Selected)
                {
                    SizeF size = e.Graphics.MeasureString(node.Text, Font);
                    e.Graphics.FillRectangle(SystemBrushes.Highlight, textLeft, top, size.Width, rowHeight);
                }

                node.RenderText(e.Graphics, Font, textLeft, top + 1);
            }
        }

        private ManagedTreeNode NodeAt(Point location)
        {
            int index = _vScrollBar.Value + location.Y / RowHeight;
            return index >= 0 && index < Nodes.VisibleCount ? Nodes[index] : null;
        }

        private void Toggle(ManagedTreeNode node)
        {
            if (node.IsExpanded)
            {
                Collapse(node);
            }
            else
            {
                Expand(node);
            }
        }
    }
}
