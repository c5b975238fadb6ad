/*
 * Serializable description of one REST execution step: an endpoint URL plus variable mappings,
 * which the constructor starts as an empty list rather than null.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.TaskFactory.Components.Sources.Rest
{
    [Serializable]
    public class RestExecutionMappingStep
    {
        public RestExecutionMappingStep()
        {
            VariableMappings = new List<ExecutionStepVariableMapping>();
        }

        public string RestEndpointUrl { get; set; }

        public List<ExecutionStepVariableMapping> VariableMappings { get; set; }
    }
}
