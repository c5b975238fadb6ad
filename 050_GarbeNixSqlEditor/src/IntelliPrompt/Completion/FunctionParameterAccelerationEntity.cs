/*
 * Holds one function's name and its per-parameter completion rules, copied into a list when
 * constructed.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    public class FunctionParameterAccelerationEntity
    {
        public string FunctionName { get; private set; }
        public IList<FunctionParameterAccelerationEntityParameter> Parameters { get; private set; }

        public FunctionParameterAccelerationEntity(string functionName, IEnumerable<FunctionParameterAccelerationEntityParameter> parameters)
        {
            if (functionName == null) throw new ArgumentNullException(nameof(functionName));
            if (parameters == null) throw new ArgumentNullException(nameof(parameters));

            FunctionName = functionName;
            Parameters = parameters.ToList();
        }

        /// <summary>
        /// Returns the completion types of the first parameter entry with the given index, or null
        /// when there is none. Static values are not returned here.
        /// </summary>
        public IList<CodeCompletionListType> GetMatchFor(int parameterIndex)
        {
            return Parameters.Where(fpaep => fpaep.ParameterIndex == parameterIndex).Select(fpaep => fpaep.CompletionTypes)
                .FirstOrDefault();
        }
    }
}
