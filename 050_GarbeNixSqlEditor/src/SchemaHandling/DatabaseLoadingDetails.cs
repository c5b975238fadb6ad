using System;
using GarbeNix.SqlEditor.IntelliPrompt.Completion;
using GarbeNix.SqlEditor.Options;

namespace GarbeNix.SqlEditor.SchemaHandling
{
    /// <summary>
    /// What a schema loading thread needs: the connection string, whether the database becomes the
    /// primary one, its qualification settings, the completion options, whether it is the first
    /// database loaded for its server, and the action to run when loading ends.
    /// </summary>
    public class DatabaseLoadingDetails
    {
        public DatabaseLoadingDetails(string connectionDetails, bool asPrimary, QualificationOptions qualificationSettings,
            CodeCompletionOptions completionOptions, bool firstServerLoad, Action onComplete)
        {
            ConnectionDetails = connectionDetails;
            AsPrimary = asPrimary;
            QualificationSettings = qualificationSettings;
            CompletionOptions = completionOptions;
            FirstServerLoad = firstServerLoad;
            OnComplete = onComplete;
        }

        public string ConnectionDetails { get; private set; }
        public bool AsPrimary { get; private set; }
        public QualificationOptions QualificationSettings { get; private set; }
        public CodeCompletionOptions CompletionOptions { get; private set; }
        public bool FirstServerLoad { get; private set; }
        public Action OnComplete { get; private set; }
    }
}
