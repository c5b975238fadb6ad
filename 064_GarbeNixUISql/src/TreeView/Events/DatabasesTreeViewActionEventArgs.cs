using System;

namespace GarbeNix.UI.Sql.TreeView.Events
{
    /// <summary>
    /// Event args that have to do with a control action base
    /// </summary>
    public abstract class DatabasesTreeViewActionEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeViewActionEventArgs"/> class.
        /// </summary>
        protected DatabasesTreeViewActionEventArgs()
        {
        }
    }

    /// <summary>
    /// Events args that deal with a GroupEntry being a
    /// significant component of the event
    /// </summary>
    public abstract class DatabasesTreeViewGroupActionEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeViewGroupActionEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group.</param>
        protected DatabasesTreeViewGroupActionEventArgs(Common.Sql.Grouping.GroupEntry group)
        {
            // A null group is allowed. GroupName then returns an empty string instead of throwing.
            GroupEntry = group;
        }

        /// <summary>
        /// Gets or sets the group entry.
        /// </summary>
        /// <value>The group entry.</value>
        public Common.Sql.Grouping.GroupEntry GroupEntry { get; private set; }

        /// <summary>
        /// Gets the name of the group.
        /// </summary>
        /// <value>The name of the group.</value>
        public string GroupName
        {
            get
            {
                // ReSharper disable RedundantTernaryExpression
                return GroupEntry == null ? string.Empty : GroupEntry.GroupName;
                // ReSharper restore RedundantTernaryExpression
            }
        }
    }

    /// <summary>
    /// Event args that deal with a registration string and a Group
    /// entry (where the registration was stored)
    /// </summary>
    public abstract class DatabasesTreeViewRegistrationActionEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeViewRegistrationActionEventArgs"/> class.
        /// </summary>
        /// <param name="group">The group entry.</param>
        /// <param name="registration">The registration.</param>
        protected DatabasesTreeViewRegistrationActionEventArgs(Common.Sql.Grouping.GroupEntry group, string registration)
        {
            // The group may be null, for example for a registration that sits outside any group.
            GroupEntry = group;
            // The registration string is stored without any parsing or validation.
            Registration = registration;
        }

        /// <summary>
        /// Gets or sets the group entry.
        /// </summary>
        /// <value>The group entry.</value>
        public Common.Sql.Grouping.GroupEntry GroupEntry { get; private set; }

        /// <summary>
        /// Gets the name of the group.
        /// </summary>
        /// <value>The name of the group.</value>
        public string GroupName
        {
            get
            {
                // ReSharper disable RedundantTernaryExpression
                return GroupEntry == null ? string.Empty : GroupEntry.GroupName;
                // ReSharper restore RedundantTernaryExpression
            }
        }

        /// <summary>
        /// Gets or sets the registration.
        /// </summary>
        /// <value>The registration.</value>
        public string Registration { get; private set; }
    }

    /// <summary>
    /// Event args that deal with a KnownServerRecord being a
    /// significant component of the event
    /// </summary>
    public abstract class DatabasesTreeViewServerActionEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="DatabasesTreeViewServerActionEventArgs"/> class.
        /// </summary>
        /// <param name="serverRecord">The server record.</param>
        protected DatabasesTreeViewServerActionEventArgs(Common.Sql.Grouping.KnownServerRecord serverRecord)
        {
            ServerRecord = serverRecord;
        }

        /// <summary>
        /// Gets the name of the server.
        /// </summary>
        /// <value>The name of the server.</value>
        public string ServerName
        {
            get
            {
                // A null record gives an empty server name instead of an exception.
                return ServerRecord != null ? ServerRecord.ServerName : string.Empty;
            }
        }

        /// <summary>
        /// Gets or sets the server record.
        /// </summary>
        /// <value>The server record.</value>
        public Common.Sql.Grouping.KnownServerRecord ServerRecord { get; private set; }
    }
}
