/*
 * Pairs a column with the store it was found in, plus an ambiguity flag callers can set.
 */
namespace GarbeNix.SqlEditor.Tokenization.Stores
{
    internal class ReferencedDataStoreColumn
    {
        public DataStoreColumn Column { get; private set; }
        public DataStore Store { get; private set; }
        public bool IsAmbiguous { get; set; }
        public ReferencedDataStoreColumn(DataStoreColumn column, DataStore store)
        {
            this.Column = column;
            this.Store = store;
        }

    }

    
}
