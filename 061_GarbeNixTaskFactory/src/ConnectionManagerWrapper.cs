/*
 * Wraps a connection manager with an IsSelected flag for choosing it from a list. Its name, ID and
 * creation name are copied at construction. ToString returns the name, so a bound list shows it.
 */
using Microsoft.SqlServer.Dts.Runtime;

namespace GarbeNix.TaskFactory
{
    public class ConnectionManagerWrapper
    {
        readonly string _name;
        readonly string _id;
        readonly ConnectionManager _connection;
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
        /// Builds a wrapper from a name and ID alone: Connection is null and CreationName stays
        /// null until set, so callers must check both before use.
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
            get { return _creationName; }
            set { _creationName = value; }
        }

        public bool IsSelected { get; set; }

        public string Name
        {
            get { return _name; }
        }

        public string ID
        {
            get { return _id; }
        }

        public ConnectionManager Connection
        {
            get { return _connection; }
        }

        public override string ToString()
        {
            return _name;
        }
    }
}
