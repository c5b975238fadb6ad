/*
 * Settable lists of custom properties, inputs, outputs and runtime connections.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Models
{
    public interface IMetaDataWrapper
    {
        IList<CustomProperty> CustomProperties { get; set; }
        IList<Input> Inputs { get; set; }
        IList<Output> Outputs { get; set; }
        IList<RuntimeConnection> RuntimeConnections { get; set; }
    }
}
