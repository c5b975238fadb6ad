/*
 * Wraps an object with a name-to-value property dictionary and a setter for named properties.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.ConnectionManagers.UI
{
    public interface IConnectionManagerWrapper
    {
        object InnerObject { get; set; }
        Dictionary<string, object> Properties { get; set; }
        void SetProperty(string property, object value);
    }
}
