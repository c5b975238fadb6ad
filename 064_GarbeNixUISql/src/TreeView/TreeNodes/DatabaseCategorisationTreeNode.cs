/*
 * Base for category nodes that take no part in drag and drop: dragging is refused, no drop effect
 * is reported, every dropped node is rejected and no node is produced.
 */
using System.Windows.Forms;
using GarbeNix.UI.TreeView;

namespace GarbeNix.UI.Sql.TreeView.TreeNodes
{
	internal abstract class DatabaseCategorisationTreeNode : DragDropTreeNode
	{
		protected DatabaseCategorisationTreeNode(string text, int imageIndex)
			: base(text, imageIndex)
		{
		}

		public override DragDropEffects DroppableEffect(DragDropTreeNode treeNode)
		{
			return DragDropEffects.None;
		}

		public override DragDropTreeNode DroppedNode(DragDropTreeNode treeNode)
		{
			return null;
		}

		public override bool IsDraggable
		{
			get { return false; }
		}

		public override bool IsDroppable(DragDropTreeNode treeNode)
		{
			return false;
		}
	}
}
