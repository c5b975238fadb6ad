/*
 * Base for container nodes that can't be dragged; subclasses such as GroupNode decide which drops
 * they accept.
 */
using GarbeNix.UI.TreeView;

namespace GarbeNix.UI.Sql.TreeView.TreeNodes
{
	internal abstract class DatabaseContainerTreeNode : DragDropTreeNode
	{
		protected DatabaseContainerTreeNode(string text, int imageIndex)
			: base(text, imageIndex)
		{
		}

		public override bool IsDraggable
		{
			get { return false; }
		}
	}
}
