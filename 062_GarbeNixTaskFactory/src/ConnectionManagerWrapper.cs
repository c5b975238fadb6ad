// 
// Represent a SSIS connection manager.
//

namespace GarbeNix.TaskFactory
{
    using Microsoft.SqlServer.Dts.Runtime;

    /// <summary>
    /// Wraps a connection manager for list binding, with a selection flag. It is either built from
    /// a live manager, which fills every field, or from a bare name and ID, which leaves Connection
    /// and CreationName null.
    /// </summary>
    public class ConnectionManagerWrapper
    {
        #region Fields
        private readonly string name;
        private readonly string id;
        private readonly ConnectionManager cm;
        /// <summary>
        /// Not readonly because CreationName has a setter; it stays null after the name-and-ID
        /// constructor until it is set.
        /// </summary>
        private string creationName;
        private bool isSelected;
        #endregion Fields
        #region Constructors

        /// <summary>
        /// Creates an object for nice binding purposes.
        /// </summary>
        /// <param name="connection">The connection manager.</param>
        public ConnectionManagerWrapper(ConnectionManager connection)
        {
            IsSelected = false;
            cm = connection;
            name = connection.Name;
            id = connection.ID;
            // The name, ID and creation name are copied once, so later changes on the manager are
            // not seen here.
            creationName = connection.CreationName;
        }

        /// <summary>
        /// Creates an object for nice display in a combobox.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="id">The identifier.</param>
        public ConnectionManagerWrapper(string name, string id)
        {
            IsSelected = false;
            this.name = name;
            this.id = id;
            // Connection returns null for wrappers built this way, so callers must check it before
            // use.
            this.cm = null;
        }
        #endregion Constructors
        #region Properties

        public string CreationName
        {
            get
            {
                return creationName;
            }
            set
            {
                creationName = value;
            }
        }

        public bool IsSelected
        {
            get
            {
                return this.isSelected;
            }
            set
            {
                isSelected = value;
            }
        }

        public string Name
        {
            get
            {
                return this.name;
            }
        }

        public string ID
        {
            get
            {
                return this.id;
            }
        }

        public ConnectionManager Connection
        {
            get
            {
                return this.cm;
            }
        }
        #endregion Properties
        #region Methods

        /// <summary>
        /// Controls that show items through ToString display the connection name.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }
        #endregion Methods
    }
}
