using System.Data.SqlClient;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.Common.Sql.Helper;

namespace GarbeNix.UI.Sql.TreeView.TreeNodes
{
    /// <summary>
    /// A tree node for storing a simple registration
    /// </summary>
    internal class RegistrationNode : DatabaseLeafTreeNode
    {
        private string _dbcd;

        /// <summary>
        /// Initializes a new instance of the <see cref="RegistrationNode"/> class.
        /// </summary>
        /// <param name="connectionString">The database connection string</param>
        public RegistrationNode(string connectionString)
            : base(new SqlConnectionStringBuilder(connectionString).RepresentativeName(), (int)DatabasesTreeView.DatabaseImages.RegistrationNode)
        {
            // The string is stored before the status lookup below, so ConnectionDetails is set
            // even if that lookup throws.
            _dbcd = connectionString;

            // This sets the state image once, at construction. A status that is not listed leaves
            // the image at its default. CurrentStateImage looks the status up again on every read.
            switch (ConnectivityChecker.Instance.ConnectivityStatus(connectionString))
            {
                case ConnectivityTestStatus.None:
                    StateImageIndex = (int)DatabasesTreeView.StateImages.None;
                    break;
                case ConnectivityTestStatus.HostNameNotAvailable:
                // Server-not-found, bad credentials and other failures all share the same
                // not-available image.
                case ConnectivityTestStatus.DatabaseLoginDenied:
                case ConnectivityTestStatus.CannotConnectToServer:
                    StateImageIndex = (int)DatabasesTreeView.StateImages.NotAvailable;
                    break;
                case ConnectivityTestStatus.DatabaseDoesNotExist:
                    StateImageIndex = (int)DatabasesTreeView.StateImages.DoesNotExist;
                    break;
                case ConnectivityTestStatus.ConnectedOk:
                    StateImageIndex = (int)DatabasesTreeView.StateImages.Available;
                    break;
            }
        }

        /// <summary>
        /// Gets or sets the connection details
        /// </summary>
        /// <value>The connection details.</value>
        internal override string ConnectionDetails
        {
            get
            {
                return _dbcd;
            }
            set
            {
                _dbcd = value;
            }
        }

        /// <summary>
        /// Gets the state image of the node.
        /// </summary>
        /// <value>The current state image.</value>
        /// <remarks>
        /// This is not a settable value (since the state is inherent in this type of node)
        /// </remarks>
        internal override DatabasesTreeView.StateImages CurrentStateImage
        {
            get
            {
                // A null string is never passed to the connectivity checker; it maps straight to
                // None.
                if (_dbcd == null)
                {
                    return DatabasesTreeView.StateImages.None;
                }

                var status = ConnectivityChecker.Instance.ConnectivityStatus(_dbcd);

                if (status == ConnectivityTestStatus.ConnectedOk)
                {
                    return DatabasesTreeView.StateImages.Available;
                }

                if (status == ConnectivityTestStatus.DatabaseDoesNotExist)
                {
                    return DatabasesTreeView.StateImages.DoesNotExist;
                }

                // Any status other than OK, DatabaseNotFound and None counts as not available,
                // including statuses added later. The constructor's switch, by contrast, covers
                // only the listed cases.
                if (status != ConnectivityTestStatus.None)
                {
                    return DatabasesTreeView.StateImages.NotAvailable;
                }

                return DatabasesTreeView.StateImages.None;
            }
        }

        /// <summary>
        /// Gets the parent group entry.
        /// </summary>
        /// <value>The parent group entry.</value>
        internal override GroupEntry ParentGroupEntry
        {
            get
            {
                // Returns null when the node is at the root or sits under a node that is not a
                // GroupNode.
                if (Parent != null && Parent is GroupNode)
                {
                    var gn = Parent as GroupNode;

                    return gn.RegistrationGroupEntry;
                }
                
                return null;
            }
        }
    }
}
