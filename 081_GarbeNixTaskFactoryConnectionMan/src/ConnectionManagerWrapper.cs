/*
 * Wraps an SSIS runtime ConnectionManager behind an interface, exposing its InnerObject and
 * letting callers set runtime properties by name.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    public interface IConnectionManagerWrapper
    {
        object InnerObject { get; set; }
        Dictionary<string, object> Properties { get; set; }

        void SetProperty(string property, object value);
    }

    public class ConnectionManagerWrapper : IConnectionManagerWrapper
    {
        private readonly ConnectionManager _connectionManager;

        public ConnectionManagerWrapper(ConnectionManager connectionManager)
        {
            _connectionManager = connectionManager;
            // InnerObject is captured once here; assigning the property later does not change the
            // wrapped connection manager.
            InnerObject = connectionManager.InnerObject;
        }

        public object InnerObject { get; set; }
        public Dictionary<string, object> Properties { get; set; }

        public void SetProperty(string property, object value)
        {
            if (_connectionManager == null) return;
            // Writes through the connection manager's own property collection by name; the
            // Properties dictionary is neither read nor filled here.
            _connectionManager.Properties[property].SetValue(_connectionManager, value);
        }
    }
}
