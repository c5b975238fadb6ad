namespace GarbeNix.LegiTest.Core.Filtering
{
    using Irony.Parsing;

    /// <summary>
    /// Provides a wrapper around Irony LanguageData
    /// </summary>
    public static class FilterGrammarProvider
    {
        /// <summary>
        /// Backing field for LanguageData
        /// </summary>
        private static LanguageData _languageData;

        /// <summary>
        /// Lock object
        /// </summary>
        private static readonly object _syncRoot = new object();

        /// <summary>
        /// Gets the filter grammar used in the filter system
        /// </summary>
        private static LanguageData FilterLanguageData
        {
            get
            {
                // Building the language data compiles the grammar, so the lock makes sure only one
                // instance is ever built and shared.
                lock (_syncRoot)
                {
                    if (_languageData == null)
                    {
                        _languageData = new LanguageData(new FilterGrammar());
                    }
                }

                // Read outside the lock, which is fine because the field is only ever set once and
                // never cleared.
                return _languageData;
            }
        }

        /// <summary>
        /// Gets a thread-safe FilterGrammarProvider.LanguageData singleton instance.
        /// </summary>
        public static LanguageData LanguageData
        {
            get
            {
                return FilterLanguageData;
            }
        }
    }
}
