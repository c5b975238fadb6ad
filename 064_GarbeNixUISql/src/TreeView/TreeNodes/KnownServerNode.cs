using System.Data.SqlClient;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.UI.Sql.TreeView.NodeInterfaces;

namespace GarbeNix.UI.Sql.TreeView.TreeNodes
{
    /// <summary>
    /// A node that displays a known server (as opposed to an individual database)
    /// </summary>
    internal class KnownServerNode : DatabaseCategorisationTreeNode, IServerConnectionDetailsNode
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="KnownServerNode"/> class.
        /// </summary>
        /// <param name="ksr">The server being represented by the node.</param>
        /// <param name="isNew">Whether the known server being represented is new or not (affects display)</param>
        public KnownServerNode(KnownServerRecord ksr, bool isNew)
            : base(ksr.ServerName, (int)DatabasesTreeView.DatabaseImages.ServerNode)
        {
            // The record is kept as given and later read by NodeConnectionDetails, so changes made
            // to it after construction show up in the connection string but not in the image
            // chosen here.
            ServerEntry = ksr;
            // Unavailability is checked first, so an unreachable server shows the unavailable
            // image even when it is also new. A reachable server that is not new keeps the
            // file-server image passed to the base constructor.
            if (!ksr.Available)
            {
                ImageIndex = (int)DatabasesTreeView.DatabaseImages.ServerNodeNotAvailable;
                // The selected image is set to match, so the icon does not switch back to the base
                // image when the node is selected.
                SelectedImageIndex = ImageIndex;
            }
            else if (isNew)
            {
                ImageIndex = (int)DatabasesTreeView.DatabaseImages.NewServerNode;
                SelectedImageIndex = ImageIndex;
            }
        }

        /// <summary>
        /// Gets the connection details representing the use of a default database
        /// on the server the known server represents.
        /// </summary>
        /// <value>The connection details.</value>
        public string NodeConnectionDetails
        {
            get
            {
                // Only the first stored credential is used. Any other credentials are ignored
                // here.
                if (ServerEntry.Credentials.Count > 0)
                {
                    var cred = ServerEntry.Credentials[0];

                    // Both the user name/password and the integrated security flag are copied from
                    // the credential as they stand. SqlConnectionStringBuilder writes out
                    // whichever values are set.
                    return new SqlConnectionStringBuilder
                    {
                        DataSource = ServerEntry.ServerName,
                        UserID = cred.UserName,
                        Password = cred.Password,
                        IntegratedSecurity = cred.UseIntegratedSecurity
                    }.ConnectionString;
                }

                // With no credentials, the string holds only the data source and relies on the
                // builder's defaults for everything else.
                return new SqlConnectionStringBuilder
                    {
                        DataSource = ServerEntry.ServerName
                    }.ConnectionString;
            }
        }
    
        /// <summary>
        /// Gets or sets the server entry.
        /// </summary>
        /// <value>The server entry (the underlying well-known server for this node).</value>
        public KnownServerRecord ServerEntry { get; private set; }
    }
}
