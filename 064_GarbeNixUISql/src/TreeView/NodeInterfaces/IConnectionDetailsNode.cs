/*
 * Lets a tree node expose its connection details as one read-only string.
 */
using System.Data.SqlClient;

namespace GarbeNix.UI.Sql.TreeView.NodeInterfaces
{
    public interface IConnectionDetailsNode
    {
        string NodeConnectionDetails { get; }
    }
}
