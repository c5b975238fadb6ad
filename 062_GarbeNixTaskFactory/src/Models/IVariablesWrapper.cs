/*
 * Holds a settable list of variable wrappers.
 */
using System.Collections.Generic;

namespace GarbeNix.TaskFactory.Models
{
    public interface IVariablesWrapper
    {
        IList<VariableWrapper> Variables { get; set; }
    }
}
