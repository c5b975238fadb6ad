using Irony.Parsing;

namespace GarbeNix.CarbonFramework.ExpressionEval
{
    /// <summary>
    /// Container for the <see cref="LanguageData"/> generated from the <see cref="PathGrammar"/> class
    /// </summary>
    public static class PathGrammarProvider
    {
        /// <summary>
        /// Built lazily on first access and then kept for the life of the process.
        /// </summary>
        private static LanguageData languageData;
        private static readonly object LanguageDataLock = new object();

        /// <summary>
        /// Gets the LanguageData that represents how <see cref="PathGrammar"/> is used to form the parse tree
        /// This is a singleton instance, but is threadsafe
        /// </summary>
        /// 
        ///  <returns>The PathGrammar language data.</returns>
        public static LanguageData LanguageData
        {
            get
            {
                // Every read takes the lock, so the grammar and its licence check run at most once
                // even when threads race on first use.
                lock (LanguageDataLock)
                {
                    if (languageData == null)
                    {
                        // If construction throws, the field stays null and the next access tries
                        // again.
                        languageData = new LanguageData(new PathGrammar());
                    }

                    return languageData;
                }
            }
        }
    }
}
