namespace GarbeNix.SqlEditor.Tokenization.Entities
{
    using System.Collections.Generic;
    using System.Linq;
    using ActiproSoftware.Text;
    using Garvibex.SchemaEngine.SchemaElements;
    using Garvibex.SchemaEngine.SchemaElements.Concrete;
    using GarbeNix.SqlEditor.Helper;

    internal class TableTypeVariableEntity : TabularEntity, ITypedEntity
    {
        /// <summary>
        /// Original name of the variable type.
        /// This is only used when Type is null
        /// </summary>        
        private readonly string _typeName;

        /// <summary>
        /// Type of the variable (user defined declared table type). This can never be null.
        /// </summary>
        public string TypeName
        {
            get
            {
                // If type entry is not null, it means that origianally the type was a table type (User defined)
                return Type == null ? _typeName : GetNaturalTypeName(Type);
            }
        }

        public SysEntry Type
        {
            get;
            private set;
        }

        public override TabularEntityType EntityType
        {
            get { return TabularEntityType.TableTypeVariable; }
        }

        /// <summary>
        /// Columns come from the schema's table type and are rebuilt on each read. They are empty
        /// when the type is unresolved or is not a SysType.
        /// </summary>
        protected override IList<EntityColumn> ColumnsInternal
        {
            get 
            {
                List<EntityColumn> entites = new List<EntityColumn>();
                SysType type = Type as SysType;
                if (type != null)
                {
                    // Each column gets its schema description as TypeName and its bare data type
                    // name as TypeNameOnly.
                    entites.AddRange(type.Columns.Select(sc => new EntityColumn(sc.Name, sc.DataTypeDescription, sc.DataTypeName)));
                }

                return entites;
            }
        }

        public TableTypeVariableEntity(string name, int lineNumber, TextRange range, string typeName, SysEntry typeEntry)
            : base(name, lineNumber, range)
        {
            _typeName = typeName;
            Type = typeEntry;
        }

        public override string TypeTitle
        {
            get { return "Table Type Variable"; }
        }

        protected override int ImageIndex
        {
            get { return SqlImageHelper.GetImageIndex(TokenWordType.TableVariable); }
        }
    }
}
