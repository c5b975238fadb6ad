/*
 * Copies the name, ID, identification string and connection manager ID of an SSIS runtime
 * connection into a plain object.
 */
using System;
using Microsoft.SqlServer.Dts.Pipeline.Wrapper;

namespace GarbeNix.TaskFactory.Models
{
    public class RuntimeConnection
    {
        public RuntimeConnection()
        {
            
        }

        /// <summary>
        /// Throws ArgumentNullException for a null connection. The parameterless constructor leaves
        /// every property at its default: null strings and an ID of 0.
        /// </summary>
        public RuntimeConnection(IDTSRuntimeConnection100 connection)
        {
            if (connection == null)
            {
                throw new ArgumentNullException(nameof(connection));
            }
            Name = connection.Name;
            ID = connection.ID;
            IdentificationString = connection.IdentificationString;
            ConnectionManagerID = connection.ConnectionManagerID;
        }
        public string ConnectionManagerID { get; set; }
        public string IdentificationString { get; set; }
        public string Name { get; set; }
        public int ID { get; set; }
    }
}
