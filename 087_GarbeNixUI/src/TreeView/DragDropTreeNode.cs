using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;

namespace GarbeNix.UI.TreeView 
{
    /// <summary>
    /// Customized TreeNode which is used by the <see cref="DragDropTreeView"/>. It defines the dragging and dropping behavior of the node.
    /// </summary>
    [System.Serializable()]
    public abstract class DragDropTreeNode : TreeNode 
    {
        /// <summary>
        /// Returns true if the node can be dragged
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Draggable", Justification = "Spelling is correct")]
        public abstract bool IsDraggable { get; }

        /// <summary>
        /// Returns the DragDropEffect to apply to the drop node
        /// </summary>
        /// <param name="treeNode">The node that is being dragged over</param>
        /// <returns>The DropDropEffects</returns>
        public abstract DragDropEffects DroppableEffect(DragDropTreeNode treeNode);

        /// <summary>
        /// Called when the node is dropped on another node. Allows the current node to decide how to process the drop. 
        /// </summary>
        /// <param name="treeNode">The node being dropped onto</param>
        /// <returns>The final node to be added to the tree.</returns>
        public abstract DragDropTreeNode DroppedNode(DragDropTreeNode treeNode);

        /// <summary>
        /// Returns true if the dragged node can be dropped onto the the current node.
        /// </summary>
        /// <param name="treeNode">The node being dragged onto the current node</param>
        public abstract bool IsDroppable(DragDropTreeNode treeNode);


        /// <summary>
        /// Creates an empty DragDropTreeNode
        /// </summary>
        protected DragDropTreeNode() 
        {
        }

        /// <summary>
        /// Creates a DragDropTreeNode with text and image.
        /// </summary>
        /// <param name="text">The text to be displayed in the tree</param>
        /// <param name="imageIndex">The image index used for both the normal and the selected state</param>
        protected DragDropTreeNode(string text, int imageIndex) : base(text, imageIndex, imageIndex) 
        {
        }
    }
}
