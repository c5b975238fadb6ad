/*
 * Lists the outcomes of checking a database connection: valid, or the first missing input or
 * failure found.
 */
using System.Data.SqlClient;

namespace GarbeNix.UI.Sql.Controls
{
    public enum DatabaseConnectionValidity
    {
        Valid,
        ServerNotSelected,
        DatabaseNotSelected,
        UserNameNotEntered,
        DatabaseConnectivityTestFailed
    }
}
