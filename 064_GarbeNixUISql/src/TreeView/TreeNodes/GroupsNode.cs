/*
 * Fixed category node labelled from a resource string, inheriting refusal of all drag and drop.
 */
using System.Data.SqlClient;
using GarbeNix.UI.Sql.Properties;
using GarbeNix.UI.Sql.TreeView.Events;

namespace GarbeNix.UI.Sql.TreeView.TreeNodes
{
	internal class GroupsNode : DatabaseCategorisationTreeNode
	{
		public GroupsNode() : base(Strings.GroupsNode_Groups, 4) { }
	}
}
