using GarbeNix.UI.Sql.Properties;

namespace GarbeNix.UI.Sql.TreeView.TreeNodes
{
    /// <summary>
    /// A node used for storing known servers
    /// </summary>
    internal class ServersNode : DatabaseCategorisationTreeNode
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ServersNode"/> class.
        /// </summary>
        public ServersNode() 
            : base(Strings.ServersNode_Servers, (int)DatabasesTreeView.DatabaseImages.ServersNode)
        {
        }
    }
}
