using System;
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// Wrapper object for a connection manager
    /// </summary>
    public class ConnectionManagerWrapper
    {
        /// <summary>
        /// Name and ID are fixed at construction; only CreationName and IsSelected can change
        /// afterwards.
        /// </summary>
        readonly string _name;
        readonly string _id;
        readonly ConnectionManager _conn;
        string _creationName;
        bool _isSelected;
        /// <summary>
        /// Initializes a new instance of the <see cref="ConnectionManagerWrapper"/> class.
        /// </summary>
        /// <param name="connection">The connection.</param>
        public ConnectionManagerWrapper(ConnectionManager connection)
        {
            // Every wrapper starts unselected, whichever constructor built it.
            IsSelected = false;
            _conn = connection;
            // Reading Name, ID and CreationName here means a null connection throws at
            // construction rather than later.
            _name = connection.Name;
            _id = connection.ID;
            _creationName = connection.CreationName;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="ConnectionManagerWrapper"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="id">The identifier.</param>
        public ConnectionManagerWrapper(string name, string id)
        {
            // Builds a wrapper with no backing connection, so Connection stays null and
            // CreationName stays null until it is set.
            IsSelected = false;
            _name = name;
            _id = id;
            _conn = null;
        }
        /// <summary>
        /// Gets or sets the name of the creation.
        /// </summary>
        /// <value>
        /// The name of the creation.
        /// </value>
        public string CreationName
        {
            get { return _creationName; }
            set { _creationName = value; }
        }
        /// <summary>
        /// Gets or sets a value indicating whether this instance is selected.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is selected; otherwise, <c>false</c>.
        /// </value>
        public bool IsSelected
        {
            get { return _isSelected; }
            set { _isSelected = value; }
        }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name
        {
            get { return _name; }
        }
        /// <summary>
        /// Gets the identifier.
        /// </summary>
        /// <value>
        /// The identifier.
        /// </value>
        public string ID { get { return _id; } }

        /// <summary>
        /// Gets the connection.
        /// </summary>
        /// <value>
        /// The connection.
        /// </value>
        public ConnectionManager Connection { get { return _conn; } }

        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // The name alone is the display text, so two wrappers with the same name look
            // identical in a list even when their IDs differ.
            return _name;
        }
    }
}
