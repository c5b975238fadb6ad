/*
 * Declares 21 handler methods, one per kind of databases-tree change: nodes, groups, known servers
 * and databases, registrations and connectivity checks. Each takes its own event-args type and
 * returns void, so an implementer gets every change through one object but cannot send a result
 * back through these calls.
 */
namespace GarbeNix.UI.Sql.TreeView.DistributionEvents
{
    /// <summary>
    /// An implementer must provide all 21 methods, even for events it ignores.
    /// </summary>
    public interface IDistributionEventProcessor
    {
        void OnConnectivityChecked(DatabasesTreeConnectivityCheckedEventArgs e);
        void OnConnectivityChecking(DatabasesTreeConnectivityCheckingEventArgs e);
        void ProcessCollapse(DatabasesTreeNodeCollapsedEventArgs e);
        void ProcessExpand(DatabasesTreeNodeExpandedEventArgs e);
        void ProcessGroupAdded(DatabasesTreeGroupAddedEventArgs e);
        void ProcessGroupDeleted(DatabasesTreeGroupDeletedEventArgs e);
        void ProcessKnownDatabaseAdded(DatabasesTreeKnownServerDatabaseAddedEventArgs e);
        void ProcessKnownDatabaseRemoved(DatabasesTreeKnownServerDatabaseRemovedEventArgs e);
        void ProcessKnownServerAdded(DatabasesTreeKnownServerAddedEventArgs e);
        void ProcessKnownServerAvailabilityDetermined(DatabasesTreeKnownServerAvailabilityDeterminedEventArgs e);
        void ProcessKnownServerRemoved(DatabasesTreeKnownServerRemovedEventArgs e);
        void ProcessRegistrationAdded(DatabasesTreeRegistrationAddedEventArgs e);
        /// <summary>
        /// Connectivity checks on a single registration have their own checking and checked pair,
        /// separate from the tree-wide pair at the top.
        /// </summary>
        void ProcessRegistrationConnectivityChecked(DatabasesTreeRegistrationConnectivityCheckedEventArgs e);
        void ProcessRegistrationConnectivityChecking(DatabasesTreeRegistrationConnectivityCheckingEventArgs e);
        void ProcessRegistrationCredentialEdited(DatabasesTreeRegistrationCredentialEditedEventArgs e);
        void ProcessRegistrationDeleted(DatabasesTreeRegistrationDeletedEventArgs e);
        void ProcessRegistrationEdited(DatabasesTreeRegistrationEditedEventArgs e);
        void ProcessRegistrationMoved(DatabasesTreeRegistrationMovedEventArgs e);
        void ProcessRegistrationSetAsDefault(DatabasesTreeRegistrationSetAsDefaultEventArgs e);
        void ProcessRename(DatabasesTreeNodeRenamedEventArgs e);
        /// <summary>
        /// Credential edits for a server arrive here, apart from edits for a single registration.
        /// </summary>
        void ProcessServerCredentialEdited(DatabasesTreeServerCredentialEditedEventArgs e);
    }
}
