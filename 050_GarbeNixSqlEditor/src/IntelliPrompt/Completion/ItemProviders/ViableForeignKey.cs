using Garvibex.SchemaEngine.SchemaElements.Concrete;
using GarbeNix.SqlEditor.Tokenization.Stores;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    /// <summary>
    /// A foreign key that joins two data stores of a statement: the store holding the key and the
    /// store it references.
    /// </summary>
    internal class ViableForeignKey
    {
        public ViableForeignKey(SysForeignKeyConstraint foreignKeyConstraint, DataStore parentDataStore, DataStore referencedDataStore)
        {
            ForeignKeyConstraint = foreignKeyConstraint;
            ParentDataStore = parentDataStore;
            ReferencedDataStore = referencedDataStore;
        }

        public SysForeignKeyConstraint ForeignKeyConstraint { get; private set; }
        public DataStore ParentDataStore { get; private set; }
        public DataStore ReferencedDataStore { get; private set; }
    }
}
