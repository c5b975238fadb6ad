/*
 * Base for leaf nodes that each stand for one database connection: they can be dragged but accept
 * no drop, and subclasses supply the connection string, state image and owning group.
 */
using System.Windows.Forms;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.UI.Sql.TreeView.NodeInterfaces;
using GarbeNix.UI.TreeView;

namespace GarbeNix.UI.Sql.TreeView.TreeNodes
{
	internal abstract class DatabaseLeafTreeNode : DragDropTreeNode, IConnectionDetailsNode
	{
		protected DatabaseLeafTreeNode(string text, int imageIndex)
			: base(text, imageIndex)
		{
		}

		internal abstract string ConnectionDetails { get; set; }
		internal abstract DatabasesTreeView.StateImages CurrentStateImage { get; }
		internal abstract GroupEntry ParentGroupEntry { get; }
		/// <summary>
		/// Exposes the abstract ConnectionDetails, so a caller holding only an
		/// IConnectionDetailsNode still gets the subclass's connection string.
		/// </summary>
		string IConnectionDetailsNode.NodeConnectionDetails
		{
			get
			{
				return ConnectionDetails;
			}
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
			get { return true; }
		}

		public override bool IsDroppable(DragDropTreeNode treeNode)
		{
			return false;
		}
	}
}
