/*
 * Contract for an object that wraps an inner object and exposes its values as a name-keyed
 * dictionary, plus a setter for a single property.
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
