using System;
using GarbeNix.UI.TreeView;

namespace GarbeNix.UI.Events
{
    /// <summary>
    /// A node dragged onto a target node; a handler refuses the drop by setting Allowed to false.
    /// SourceParentNode is where the node came from (null for a root).
    /// </summary>
    public class DragDropTreeEventArgs : EventArgs
    {
        public DragDropTreeEventArgs(DragDropTreeNode sourceNode, DragDropTreeNode targetNode, DragDropTreeNode sourceParentNode)
        {
            this.SourceNode = sourceNode;
            this.TargetNode = targetNode;
            this.SourceParentNode = sourceParentNode;
            this.Allowed = true;
        }

        public bool Allowed { get; set; }
        public DragDropTreeNode SourceNode { get; private set; }
        public DragDropTreeNode SourceParentNode { get; private set; }
        public DragDropTreeNode TargetNode { get; private set; }
    }
}
