/*
 * Copies the name, ID, identification string and connection manager ID of an SSIS runtime
 * connection into a plain object with settable properties. The values are read once in the
 * constructor, so later changes to the source connection do not show up here. The parameterless
 * constructor leaves the strings null and ID at 0 so callers can fill the properties one by one.
 */
using System;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    /// <summary>
    /// A runtime wrapper for the transformation connections
    /// </summary>
    public class RuntimeConnection
    {
        #region fields

        private string _connectionManagerId;
        private string _identificationString;
        private string _name;
        private int _id;

        #endregion

        #region ctors      

        public RuntimeConnection()
        { }

        public RuntimeConnection(IDTSRuntimeConnection100 connection)
        {
            // A null argument fails at once with ArgumentNullException instead of with a
            // NullReferenceException on the first property read.
            if (connection == null) throw new ArgumentNullException("connection");

            Name = connection.Name;
            ID = connection.ID;
            IdentificationString = connection.IdentificationString;
            ConnectionManagerID = connection.ConnectionManagerID;
        }

        #endregion

        #region properties

        public string ConnectionManagerID
        {
            get { return _connectionManagerId; }
            set { _connectionManagerId = value; }
        }

        public string IdentificationString
        {
            get { return _identificationString; }
            set { _identificationString = value; }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public int ID
        {
            get { return _id; }
            set { _id = value; }
        }

        #endregion
    }
}
