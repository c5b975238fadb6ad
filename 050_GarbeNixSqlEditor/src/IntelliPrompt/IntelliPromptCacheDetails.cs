/*
 * Bundles a schema container with its qualification and code completion settings into one object.
 * The constructor throws ArgumentNullException for any null argument, and the properties have
 * private setters, so all three are non-null and fixed once an instance exists.
 */
namespace GarbeNix.SqlEditor.IntelliPrompt
{
    using System;

    using Garvibex.SchemaEngine.Container;

    using GarbeNix.SqlEditor.Options;
    using GarbeNix.SqlEditor.IntelliPrompt.Completion;

    public class IntelliPromptCacheDetails
    {
        public IntelliPromptCacheDetails(SchemaContainer container, QualificationOptions qualificationSettings, CodeCompletionOptions completionOptions)
        {
            if (container == null)
            {
                throw new ArgumentNullException("container");
            }

            if (qualificationSettings == null)
            {
                throw new ArgumentNullException("qualificationSettings");
            }

            if (completionOptions == null)
            {
                throw new ArgumentNullException("completionOptions");
            }

            this.Container = container;
            this.QualificationSettings = qualificationSettings;
            this.CompletionOptions = completionOptions;
        }

        public SchemaContainer Container { get; private set; }

        public QualificationOptions QualificationSettings { get; private set; }

        public CodeCompletionOptions CompletionOptions { get; private set; }
    }
}
