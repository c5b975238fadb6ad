/*
 * Pairs a CTE name with the DataStore it refers to. Both values are set once in the constructor
 * and are read-only afterwards.
 */
namespace GarbeNix.SqlEditor.Tokenization.Stores
{
    public class CteReference
    {
        public string Name { get; private set; }
        public DataStore Store { get; private set; }

        public CteReference(string name, DataStore store)
        {
            Name = name;
            Store = store;
        }
    }
}
