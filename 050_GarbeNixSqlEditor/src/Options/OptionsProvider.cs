using System;

using Garvibex.SchemaEngine.Configuration;

using GarbeNix.SqlEditor.EditorServices;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;

namespace GarbeNix.SqlEditor.Options
{
    /// <summary>
    /// Bundles the option groups the editor reads; every group is required and fixed for the
    /// lifetime of the provider.
    /// </summary>
    public class OptionsProvider : IOptionsProvider
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="OptionsProvider" /> class.
        /// </summary>
        /// <param name="completionOptions">Completion options.</param>
        /// <param name="comparisonOptions">Comparison options.</param>
        /// <param name="autoReplaceEntries">Auto replacement entries.</param>
        /// <param name="editorOptions">Editor options</param>
        /// <param name="scriptGeneratorOptions">Script generator options.</param>
        /// <exception cref="System.ArgumentNullException">
        /// completionOptions
        /// or
        /// comparisonOptions
        /// or
        /// autoReplaceEntries
        /// or
        /// editorOptions
        /// or
        /// scriptGeneratorOptions
        /// </exception>
        public OptionsProvider(CodeCompletionOptions completionOptions, ComparisonOptions comparisonOptions,
            AutoReplaceEntries autoReplaceEntries, EditorOptions editorOptions,
            ScriptGeneratorOptions scriptGeneratorOptions)
        {
            // Each argument is checked before any property is set, so a failed construction never
            // leaves a partly filled provider behind.
            if (completionOptions == null)
            {
                throw new ArgumentNullException("completionOptions");
            }

            if (comparisonOptions == null)
            {
                throw new ArgumentNullException("comparisonOptions");
            }

            if (autoReplaceEntries == null)
            {
                throw new ArgumentNullException("autoReplaceEntries");
            }

            if (editorOptions == null)
            {
                throw new ArgumentNullException(nameof(editorOptions));
            }

			if (scriptGeneratorOptions == null)
			{
				throw new ArgumentNullException(nameof(scriptGeneratorOptions));
			}

            // The properties have private setters and are only assigned here, so the same option
            // objects are shared for the provider's whole life and callers change settings by
            // mutating those objects.
            CompletionOptions = completionOptions;
            ComparisonOptions = comparisonOptions;
            AutoReplaceEntries = autoReplaceEntries;
            EditorOptions = editorOptions;
	        ScriptGeneratorOptions = scriptGeneratorOptions;
        }

        #region Properties

        /// <summary>
        /// Gets the completion options.
        /// </summary>
        public CodeCompletionOptions CompletionOptions { get; private set; }

        /// <summary>
        /// Gets the script comparison options.
        /// </summary>
        public ComparisonOptions ComparisonOptions { get; private set; }

        /// <summary>
        /// Gets the auto replace entries.
        /// </summary>
        public AutoReplaceEntries AutoReplaceEntries { get; private set; }

        /// <summary>
        /// Gets the editor options.
        /// </summary>
        public EditorOptions EditorOptions { get; private set; }

		/// <summary>
		/// Gets the script generator options.
		/// </summary>
		public ScriptGeneratorOptions ScriptGeneratorOptions { get; private set; }

        #endregion
    }
}
