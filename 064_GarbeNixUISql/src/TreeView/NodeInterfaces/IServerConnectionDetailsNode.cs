/*
 * Declares a separate type with the same read-only string property as IConnectionDetailsNode.
 */
using System.Data.SqlClient;

namespace GarbeNix.UI.Sql.TreeView.NodeInterfaces
{
    public interface IServerConnectionDetailsNode
    {
        string NodeConnectionDetails { get; }
    }
}
