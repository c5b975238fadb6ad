/*
 * Holds one column of a tabular entity: its name, the full type text shown in info tips, and a
 * further type string. All three are set once in the constructor and only read afterwards.
 */
namespace GarbeNix.SqlEditor.Tokenization.Entities
{
    public class EntityColumn
    {
        private readonly string _name;
        private readonly string _typeName;
        private readonly string _typeNameOnly;

        public string Name
        {
            get
            {
                return _name;
            }
        }

        public string TypeName
        {
            get { return _typeName; }
        }

        public string TypeNameOnly
        {
            get { return _typeNameOnly; }
        }

        public EntityColumn(string name, string typeName, string typeNameOnly)
        {
            _name = name;
            _typeName = typeName;
            _typeNameOnly = typeNameOnly;
        }
    }
}
