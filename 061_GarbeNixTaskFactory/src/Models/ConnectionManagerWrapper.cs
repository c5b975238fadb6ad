/*
 * Wraps an SSIS runtime ConnectionManager, or just a name and ID pair, as a selectable item. The
 * name, ID and creation name are captured once at construction. IsSelected starts false in both
 * constructors and is left for callers to toggle. ToString returns the name, so anything that
 * formats the object as text shows the connection name.
 */
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory.Models
{
    public class ConnectionManagerWrapper
    {
        private readonly string _name;
        private readonly string _id;
        private readonly ConnectionManager _connection;
        private string _creationName;

        public ConnectionManagerWrapper(ConnectionManager connection)
        {
            IsSelected = false;
            _connection = connection;
            _name = connection.Name;
            _id = connection.ID;
            _creationName = connection.CreationName;
        }

        /// <summary>
        /// Builds a wrapper with no underlying connection: Connection stays null, and CreationName
        /// stays null until it is assigned through its setter.
        /// </summary>
        public ConnectionManagerWrapper(string name, string id)
        {
            IsSelected = false;
            _name = name;
            _id = id;
            _connection = null;
        }

        public string CreationName
        {
            get
            {
                return _creationName;
            }

            set
            {
                _creationName = value;
            }
        }

        public bool IsSelected { get; set; }

        public string Name
        {
            get
            {
                return _name;
            }
        }

        public string ID
        {
            get
            {
                return _id;
            }
        }

        public ConnectionManager Connection
        {
            get
            {
                return _connection;
            }
        }

        public override string ToString()
        {
            return _name;
        }
    }
}
