/*
 * Tree node for one group entry, labelled with the group name and keeping the entry. When a leaf
 * node is dropped on it, a registration node is moved and a known database node is copied; either
 * way a new RegistrationNode is built from the dropped node's connection string.
 */
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.UI.Sql.TreeView.Events;
using GarbeNix.UI.TreeView;

namespace GarbeNix.UI.Sql.TreeView.TreeNodes
{
	internal class GroupNode : DatabaseContainerTreeNode
	{
		private readonly GroupEntry _ge;

		public GroupNode(GroupEntry ge)
			: base(ge.GroupName, 5)
		{
			_ge = ge;
		}

		public GroupEntry RegistrationGroupEntry { get { return _ge; } }

		public override DragDropEffects DroppableEffect(DragDropTreeNode treeNode)
		{
			switch (treeNode)
			{
				case RegistrationNode _:
					return DragDropEffects.Move;
				case KnownDatabaseNode _:
					return DragDropEffects.Copy;
				default:
					return DragDropEffects.None;
			}
		}

		public override DragDropTreeNode DroppedNode(DragDropTreeNode treeNode)
		{
			switch (treeNode)
			{
				case RegistrationNode registration:
					// Handle case for drag and drop within this tree.
					return new RegistrationNode(registration.ConnectionDetails);
				case KnownDatabaseNode database:
					// A known database with no credentials, or whose credential choice was
					// cancelled, yields null, so no registration node is created.
					if (database.ConnectionDetails == null) return null;
					// Handle case for drag and drop from another tree.
					return new RegistrationNode(database.ConnectionDetails);
				default:
					return null;
			}
		}

		public override bool IsDroppable(DragDropTreeNode treeNode)
		{
			return treeNode is DatabaseLeafTreeNode;
		}
	}
}
