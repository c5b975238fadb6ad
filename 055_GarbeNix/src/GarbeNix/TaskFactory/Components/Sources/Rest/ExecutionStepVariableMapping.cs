/*
 * Simple mutable holder pairing a variable name with a token path, with a parameterless
 * constructor.
 */
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    public class ExecutionStepVariableMapping
    {
        public ExecutionStepVariableMapping()
        {
            
        }

        public string VariableName { get; set; }

        public string TokenPath { get; set; }
    }
}
