namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders {
    /// <summary>
    /// Holds three strings for one static completion entry; only the constructor assigns them, so
    /// they stay fixed afterward.
    /// </summary>
    public class StaticCodeCompletionListEntity {
        /// <summary>
        /// No argument is checked, so null or empty strings are stored as given.
        /// </summary>
        public StaticCodeCompletionListEntity(string listText, string insertedText, string afterCursorText) {
            this.ListText = listText;
            this.InsertedText = insertedText;
            this.AfterCursorText = afterCursorText;
        }

        public string ListText { get; private set; }

        public string InsertedText { get; private set; }

        public string AfterCursorText { get; private set; }
    }
}
