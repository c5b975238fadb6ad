using System.Collections.Generic;
using GarbeNix.TaskFactory.Models;

namespace GarbeNix.TaskFactory.ConnectionManagers.RestConnection
{
    /// <summary>
    /// A connection manager that lists the endpoints of its configuration file.
    /// </summary>
    public interface IConfigurationEndpoints
    {
        IList<IRestApiEndPoint> GetEndpoints();
    }
}
