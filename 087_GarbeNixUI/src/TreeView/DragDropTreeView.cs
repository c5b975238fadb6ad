using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using GarbeNix.UI.Events;
using NotebookDesigners;
using GarbeNix.UI.Helper;
using Point = System.Drawing.Point;
using Color = System.Drawing.Color;
using SystemColors = System.Drawing.SystemColors;

namespace GarbeNix.UI.TreeView 
{
    /// <summary>
    /// Tree view that supports Drag/Drop
    /// </summary>
    public class DragDropTreeView : MouseOverTreeView 
    {
        /// <summary>
        /// Vertical scroll bar identifier
        /// </summary>
        private const int ScrollBarVertical = 1;
        /// <summary>
        /// Vertical scroll message
        /// </summary>
        private const int WmVScroll = 0x115;
        /// <summary>
        /// Scroll one line up
        /// </summary>
        private const int ScrollLineUp = 0;
        /// <summary>
        /// Scroll one line down
        /// </summary>
        private const int ScrollLineDown = 1;
        /// <summary>
        /// Background erase message
        /// </summary>
        private const int WmEraseBackground = 0x14;
        /// <summary>
        /// Empty message
        /// </summary>
        private const int WmNull = 0;

        /// <summary>
        /// The node being dragged
        /// </summary>
        private TreeNode _dragNode;
        /// <summary>
        /// The node the user is currently dragging over
        /// </summary>
        private TreeNode _previousDragOverNode;
        /// <summary>
        /// The node the user is currently dragging over (for highlighting)
        /// </summary>
        private TreeNode _previousNode;
        /// <summary>
        /// The drag-over nodes highlight color
        /// </summary>
        private readonly Color _dragOverNodeBackColor = SystemColors.Highlight;
        /// <summary>
        /// The drag-over nodes highlight color
        /// </summary>
        private readonly Color _dragOverNodeForeColor = SystemColors.HighlightText;
        /// <summary>
        /// The key state of the current mouse-over node and key state. If both are the same we will not refresh it, provides better performance.
        /// </summary>
        private int _previousDragOverKeystate = -1;

        /// <summary>
        /// Event fired when a user wants to control whether or not a node can successfully be dropped.
        /// </summary>
        public event EventHandler<DragDropTreeEventArgs> CheckDroppable;
        /// <summary>
        /// Event that fires when a node is dropped.
        /// </summary>
        public event EventHandler<DragDropTreeEventArgs> CopyDropped;
        /// <summary>
        /// Event that fires when a node is dropped.
        /// </summary>
        public event EventHandler<DragDropTreeEventArgs> MoveDropped;
        /// <summary>
        /// Allows for control over whether the tree allows drops or not. True by default.
        /// </summary>
        public sealed override bool AllowDrop 
        {
            get { return base.AllowDrop; }
            set { base.AllowDrop = value; }
        }

        /// <summary>
        /// Creates a double-buffered tree view that accepts drops
        /// </summary>
        public DragDropTreeView() 
        {
            // This works together with the background-erase suppression in WndProc to reduce
            // flicker.
            SetStyle(ControlStyles.DoubleBuffer, true);
            // AllowDrop is sealed, so setting it from the constructor cannot run a subclass
            // override.
            this.AllowDrop = true;
        }

        /// <summary>
        /// Override to disable the node dragging feature
        /// </summary>
        protected virtual bool NodeDraggingEnabled 
        {
            get { return true; }
        }

        /// <summary>
        /// Called when nodes are being dropped
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "DragEventArgs is never null according to R#")]
        protected override void OnDragDrop(DragEventArgs drgevent) 
        {
            // Remove the drag-over mouseover
            if (_previousNode != null) 
            {
                // Colours are reset to these fixed values, not to whatever the node had before
                // being highlighted.
                _previousNode.BackColor = SystemColors.HighlightText;
                _previousNode.ForeColor = SystemColors.ControlText;
                _previousNode = null;
            }

            if (_dragNode != null) 
            {
                // Figure out where the node was dropped
                Point point = PointToClient(new Point(drgevent.X, drgevent.Y));
                TreeNode targetDragNode = GetNodeAt(point);

                DragDropEffects effect;
                // The target is resolved again at drop time because the key state or handler
                // answers may differ from the last DragOver.
                targetDragNode = GetTargetParentNode(_dragNode, targetDragNode, drgevent.KeyState, out effect);
                if (targetDragNode == null) 
                {
                    // A refused drop still ends the drag, so the next DragOver from another source
                    // is ignored.
                    _dragNode = null;
                    return;
                }

                // Remove the drag-over mouseover
                targetDragNode.BackColor = SystemColors.HighlightText;
                targetDragNode.ForeColor = SystemColors.ControlText;

                TreeNode newNode;
                // Only when both nodes are DragDropTreeNode does the target build the inserted
                // node. Otherwise a plain clone is added, even for a move.
                if (targetDragNode is DragDropTreeNode && _dragNode is DragDropTreeNode) 
                {
                    DragDropTreeNode droppedNode = (targetDragNode as DragDropTreeNode).DroppedNode(_dragNode as DragDropTreeNode);
                    newNode = droppedNode;

                    // This is read before any removal so handlers see where the node came from. It
                    // is null for a root or a parent that is not a DragDropTreeNode.
                    DragDropTreeNode oldParent = _dragNode.Parent as DragDropTreeNode;

                    if (effect == DragDropEffects.Move) 
                    {
                        // If we are moving see if we are allowed
                        if (MoveDropped != null) 
                        {
                            var arg = new DragDropTreeEventArgs(droppedNode, targetDragNode as DragDropTreeNode, oldParent);
                            MoveDropped(this, arg);
                            // A refusal returns before adding, removing or base.OnDragDrop, so the
                            // tree is left unchanged.
                            if (!arg.Allowed)
                                return;
                        }
                    }
                    else if (CopyDropped != null) 
                    {
                        // Check if the copy is allowed
                        var arg = new DragDropTreeEventArgs(droppedNode, targetDragNode as DragDropTreeNode, oldParent);
                        CopyDropped(this, arg);
                        if (!arg.Allowed)
                            return;
                    }
                }
                else
                    newNode = (TreeNode)_dragNode.Clone();

               

                // Add the new node
                targetDragNode.Nodes.Add(newNode);
                // The new node is added before the original is removed, and the target is expanded
                // so the result is visible.
                targetDragNode.Expand();

                if (effect == DragDropEffects.Move) 
                {
                    _dragNode.Remove();
                }

                // The inserted node, not the original, becomes the selection.
                SelectedNode = newNode;
                _dragNode = null;
            }

            base.OnDragDrop(drgevent);
        }

        /// <summary>
        /// Called when a new drag operation is started
        /// </summary>
        protected override void OnDragEnter(DragEventArgs drgevent) 
        {
            _previousNode = null;
            base.OnDragEnter(drgevent);
        }

        /// <summary>
        /// Fixes an issue where the highlight colors stick when moving the node off the tree.
        /// </summary>
        protected override void OnDragLeave(EventArgs e) 
        {
            // Remove the drag-over mouseover
            if (_previousNode != null) 
            {
                _previousNode.BackColor = SystemColors.HighlightText;
                _previousNode.ForeColor = SystemColors.ControlText;
                _previousNode = null;
            }
            base.OnDragLeave(e);
        }

        /// <summary>
        /// Called whenever an item is being dragged over the tree.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "GarbeNix.UI.Helper.NativeMethods.SetScrollInfo(System.IntPtr,System.Int32,GarbeNix.UI.Helper.NativeMethods+SCROLLINFO@,System.Boolean)", Justification = "No sensible alternative action available.")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "DragEventArgs is never null according to R#")]
        [SuppressMessage("Microsoft.Usage", "CA1806:DoNotIgnoreMethodResults", MessageId = "GarbeNix.UI.Helper.NativeMethods.SendMessage(System.IntPtr,System.Int32,System.IntPtr,System.IntPtr)", Justification = "No sensible alternative action available.")]
        protected override void OnDragOver(DragEventArgs drgevent) 
        {
            // Only drags started by this tree's OnItemDrag are handled here.
            if (_dragNode == null) return;

            // Get current point
            Point point = PointToClient(new Point(drgevent.X, drgevent.Y));

            // Get the node under the point
            TreeNode targetDragNode = GetNodeAt(point);
            // Work is skipped while the node and key state stay the same. Because of this early
            // return, edge scrolling below also only happens when one of them changes.
            if (_previousDragOverNode == targetDragNode && _previousDragOverKeystate == drgevent.KeyState) return; // Same node and key state, no need to process
            _previousDragOverNode = targetDragNode;
            // OnItemDrag resets this to -1 so the first DragOver of each drag is always processed.
            _previousDragOverKeystate = drgevent.KeyState;

            // Over empty space the old highlight stays and no scrolling happens.
            if (targetDragNode == null) 
            { 
                return;
            }

            // Remove the highlight from the last node
            if (_previousNode != null) 
            {
                _previousNode.BackColor = SystemColors.HighlightText;
                _previousNode.ForeColor = SystemColors.ControlText;
                _previousNode = null;
            }

            DragDropEffects effect;
            targetDragNode = GetTargetParentNode(_dragNode, targetDragNode, drgevent.KeyState, out effect);
            if (targetDragNode == null) 
            {
                // None shows the no-drop cursor and keeps OnDragDrop from being reached with this
                // effect.
                drgevent.Effect = DragDropEffects.None;
            }
            else 
            {
                drgevent.Effect = effect;

                // Set the new nodes highlight
                targetDragNode.BackColor = _dragOverNodeBackColor;
                targetDragNode.ForeColor = _dragOverNodeForeColor;
            }

            // Scroll the tree depending on the point
            if (point.Y + 20 > ClientSize.Height) 
            {
                // Bottom edge: within 20 px of the bottom the position moves by 10, and within 40
                // px by 5. For example, with a height of 300, Y=285 gives 305>300 (fast) and Y=270
                // gives 310>300 (slow). The bottom zones are tested first, so on a very short tree
                // they win over the top ones.
                NativeMethods.SCROLLINFO scroll = new NativeMethods.SCROLLINFO();
                NativeMethods.GetScrollInfo(Handle, ScrollBarVertical, ref scroll);
                scroll.nPos += 10;
                // SetScrollInfo only moves the bar; the WM_VSCROLL line message makes the tree
                // scroll its content.
                NativeMethods.SetScrollInfo(Handle, ScrollBarVertical, ref scroll, true);
                NativeMethods.SendMessage(Handle, WmVScroll, (IntPtr)ScrollLineDown, IntPtr.Zero);
            }
            else if (point.Y + 40 > ClientSize.Height) 
            {
                NativeMethods.SCROLLINFO scroll = new NativeMethods.SCROLLINFO();
                NativeMethods.GetScrollInfo(Handle, ScrollBarVertical, ref scroll);
                scroll.nPos += 5;
                NativeMethods.SetScrollInfo(Handle, ScrollBarVertical, ref scroll, true);
                NativeMethods.SendMessage(Handle, WmVScroll, (IntPtr)ScrollLineDown, IntPtr.Zero);
            }
            else if (point.Y < 20) 
            {
                // Top edge: above 20 px the position moves by 10, and from 20 to 40 px by 5.
                NativeMethods.SCROLLINFO scroll = new NativeMethods.SCROLLINFO();
                NativeMethods.GetScrollInfo(Handle, ScrollBarVertical, ref scroll);
                scroll.nPos -= 10;
                NativeMethods.SetScrollInfo(Handle, ScrollBarVertical, ref scroll, true);
                NativeMethods.SendMessage(Handle, WmVScroll, (IntPtr)ScrollLineUp, IntPtr.Zero);
            }
            else if (point.Y < 40) 
            {
                NativeMethods.SCROLLINFO scroll = new NativeMethods.SCROLLINFO();
                NativeMethods.GetScrollInfo(Handle, ScrollBarVertical, ref scroll);
                scroll.nPos -= 5;
                NativeMethods.SetScrollInfo(Handle, ScrollBarVertical, ref scroll, true);
                NativeMethods.SendMessage(Handle, WmVScroll, (IntPtr)ScrollLineUp, IntPtr.Zero);
            }
            
            // This is remembered even when null, so the next DragOver, DragLeave, DragDrop or
            // Escape can undo the highlight.
            _previousNode = targetDragNode;
            base.OnDragOver(drgevent);
        }


        /// <summary>
        /// Fires when a node is being dragged
        /// </summary>
        protected override void OnItemDrag(ItemDragEventArgs e) 
        {
            if(e == null) { return; }// Null node, stop dragging

            // This clears the DragOver cache before any early return, so a refused drag does not
            // leave stale state.
            _previousDragOverNode = null;
            _previousDragOverKeystate = -1;

            if(!NodeDraggingEnabled) return;
            
            // Check if it's a draggable node
            if (e.Item is DragDropTreeNode && (!(e.Item as DragDropTreeNode).IsDraggable)) return;

            // Mark the node as being dragged
            _dragNode = SelectedNode = (TreeNode)e.Item;

            // Remove the highlight from the last node
            if (_previousNode != null) 
            {
                _previousNode.BackColor = SystemColors.HighlightText;
                _previousNode.ForeColor = SystemColors.ControlText;
            }

            // Begin dragging
            DoDragDrop(_dragNode, DragDropEffects.All);
            _dragNode = null;
        }

        /// <summary>
        /// Used to remove drag-highlight if a drop occurs with the escape key
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "KeyEventArgs is never null according to R#")]
        protected override void OnKeyUp(KeyEventArgs e) 
        {
            // Escape only clears the highlight. Cancelling the drag itself is left to the drag
            // loop.
            if (e.KeyCode == Keys.Escape && _previousNode != null) {
                _previousNode.BackColor = SystemColors.HighlightText;
                _previousNode.ForeColor = SystemColors.ControlText;
                _previousNode = null;
            }
            base.OnKeyUp(e);
        }

        protected override void WndProc(ref Message m) 
        {
            if (m.Msg == WmEraseBackground)
                m.Msg = WmNull; // suppress background erasing to reduce flicker
            base.WndProc(ref m);
        }

        /// <summary>
        /// Called to figure out the target parent node
        /// </summary>
        private TreeNode GetTargetParentNode(TreeNode draggedNode, TreeNode draggedOverNode, int keyState, out DragDropEffects effect) 
        {
            // A null result means no drop. This also covers the cursor being over empty space: a
            // root node returns here, and any other node reaches the end and returns the null
            // newParentNode.
            if (draggedNode == draggedOverNode || draggedNode.Parent == draggedOverNode) 
            {
                // Dragged onto itself, stop processing
                effect = DragDropEffects.None;
                return null;
            }

            // Check if we are dragging over nodes
            TreeNode newParentNode = draggedOverNode;
            DragDropTreeNode targetTreeNode = draggedOverNode as DragDropTreeNode;
            DragDropTreeNode dragTreeNode = draggedNode as DragDropTreeNode;
            if (targetTreeNode != null && dragTreeNode != null) 
            {
                // Every early return below leaves None here, which satisfies the out parameter.
                effect = DragDropEffects.None;
                // See if dragged node is allowed to drop over top of this node, if not allowed then look at parent
                if (!targetTreeNode.IsDroppable(dragTreeNode)) 
                {
                    // See if its allowed on the parent node
                    if (draggedOverNode.Parent is DragDropTreeNode) 
                    {
                        newParentNode = draggedOverNode.Parent;
                        targetTreeNode = newParentNode as DragDropTreeNode;
                        if (!targetTreeNode.IsDroppable(dragTreeNode)) 
                        {
                            return null;		// Not allowed
                        }
                    }
                    else
                        return null;		// Not allowed
                }

                // Check for infinite loops
                TreeNode nn = targetTreeNode;
                // Walk up from the target through its ancestors. If the dragged node is one of
                // them, the drop would put a node under its own descendant, so it is refused.
                while (nn != null) 
                {
                    if (nn == dragTreeNode) return null;
                    nn = nn.Parent;
                }

                // Check for custom droppable permission
                if (CheckDroppable != null) 
                {
                    DragDropTreeNode oldParent = null;
                    // A root node or a plain TreeNode parent gives a null old parent.
                    if (dragTreeNode.Parent is DragDropTreeNode) 
                    {
                        oldParent = dragTreeNode.Parent as DragDropTreeNode;
                    }
                    var args = new DragDropTreeEventArgs(dragTreeNode, targetTreeNode, oldParent);
                    CheckDroppable(this, args);
                    if (!args.Allowed) 
                    {
                        effect = DragDropEffects.None;
                        return null;
                    }
                }

                // Determine what to do according to keystate
                if ((keyState & 8) > 0) 
                {
                    // Copy selected
                    effect = DragDropEffects.Copy;
                }
                else 
                {
                    // Let the target node determine what to do, default would be a move
                    effect = targetTreeNode.DroppableEffect(dragTreeNode);
                }
            }
            else 
            {
                // Set drop effects manually
                effect = ((keyState & 8) > 0) ? DragDropEffects.Copy : DragDropEffects.Move;
                // A node cannot be dropped under one of its own descendants
                for (TreeNode n = newParentNode; n != null; n = n.Parent)
                {
                    if (n == draggedNode)
                    {
                        effect = DragDropEffects.None;
                        return null;
                    }
                }
            }

            return newParentNode;
        }
    }
}
