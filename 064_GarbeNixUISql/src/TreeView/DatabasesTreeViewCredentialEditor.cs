/*
 * Holds the dialog's chosen authentication mode, set by the two security buttons and read when OK
 * rebuilds the connection string.
 */
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.UI.Sql.TreeView
{
    using System.Windows.Forms;

    using System.Data.SqlClient;

    public partial class DatabasesTreeViewCredentialEditor
    {
        /// <summary>
        /// The constructor always overwrites this default from the parsed connection string via a
        /// security-button handler.
        /// </summary>
        private bool _targetUsingIntegratedSecurity = true;
    }
}
