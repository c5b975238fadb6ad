/*
 * Holds the completion list types and static completion entries for one function parameter at a
 * given index, copying both input sequences into lists.
 */
using System.Collections.Generic;
using System.Linq;
using GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion
{
    public class FunctionParameterAccelerationEntityParameter
    {
        public FunctionParameterAccelerationEntityParameter(int index, IEnumerable<CodeCompletionListType> completionTypes, IEnumerable<StaticCodeCompletionListEntity> staticValues)
        {
            // Both arguments are checked before any property is set, so a null throws without
            // leaving a partly built object.
            if (completionTypes == null) { throw new System.ArgumentNullException("completionTypes"); }
            if (staticValues == null) { throw new System.ArgumentNullException("staticValues"); }

            // ToList copies each sequence once, so later changes to the caller's collections are
            // not seen here.
            CompletionTypes = completionTypes.ToList();
            StaticValues = staticValues.ToList();
            ParameterIndex = index;
        }

        public int ParameterIndex { get; private set; }
        public IList<CodeCompletionListType> CompletionTypes { get; private set; }
        public IList<StaticCodeCompletionListEntity> StaticValues { get; private set; }
    }
}
