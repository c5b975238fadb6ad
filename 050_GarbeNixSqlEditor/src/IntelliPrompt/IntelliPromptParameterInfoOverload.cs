/*
 * Describes one signature shown in parameter info: a required title and its parameters.
 */
namespace GarbeNix.SqlEditor.IntelliPrompt
{
    using System;
    using System.Collections.Generic;

    public class IntelliPromptParameterInfoOverload
    {
        public IntelliPromptParameterInfoOverload(string title, IEnumerable<IntelliPromptParameterInfoEntry> parameters)
        {
            // An empty title is rejected as well as a null one, both as ArgumentNullException.
            if (string.IsNullOrEmpty(title))
            {
                throw new ArgumentNullException("title");
            }
            
            this.Title = title;
            // Copies the sequence into a new list, so later changes to the caller's collection do
            // not affect it; a null sequence makes the List constructor throw.
            this.Parameters = new List<IntelliPromptParameterInfoEntry>(parameters);
        }

        public string Title { get; private set; }

        public IList<IntelliPromptParameterInfoEntry> Parameters { get; private set; }
    }
}
