/*
 * Describes one step: an endpoint URL plus the variable-to-token-path mappings taken from it,
 * marked Serializable.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    [Serializable]
    public class RestExecutionMappingStep
    {
        public RestExecutionMappingStep()
        {
            // Starting with an empty list lets callers add mappings without a null check.
            VariableMappings = new List<ExecutionStepVariableMapping>();
        }

        public string RestEndpointUrl { get; set; }
        public List<ExecutionStepVariableMapping> VariableMappings { get; set; }
    }
}
