using System.Collections.Generic;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.SqlEditor.Tokenization.Stores;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    /// <summary>
    /// Columns of the same name in two data stores, offered as a join condition; each pair holds
    /// the parent store's column and the referenced store's column.
    /// </summary>
    internal class ViableKeyMatch
    {
        public ViableKeyMatch(IList<PairedEntry<string, string>> matchedColumns, DataStore parentDataStore, DataStore referencedDataStore)
        {
            MatchedColumns = matchedColumns;
            ParentDataStore = parentDataStore;
            ReferencedDataStore = referencedDataStore;
        }

        public IList<PairedEntry<string, string>> MatchedColumns { get; private set; }
        public DataStore ParentDataStore { get; private set; }
        public DataStore ReferencedDataStore { get; private set; }
    }
}
