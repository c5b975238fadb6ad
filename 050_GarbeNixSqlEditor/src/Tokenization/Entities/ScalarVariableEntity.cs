namespace GarbeNix.SqlEditor.Tokenization.Entities
{
    using ActiproSoftware.Text;
    using Garvibex.SchemaEngine.SchemaElements;
    using GarbeNix.SqlEditor.Helper;

    internal class ScalarVariableEntity : EntityDeclaration, ITypedEntity
    {
        /// <summary>
        /// Original name of the variable type.
        /// This is only used when Type is null.
        /// </summary>        
        private readonly string _typeName;

        public string TypeName
        {
            get
            {
                // If type entry is not null, it means that origianally the type was a scalar type (User defined or CLR type)
                return Type == null ? _typeName : GetNaturalTypeName(Type);
            }
        }

        public override bool HasColumns
        {
            get { return false; }
        }

        public SysEntry Type
        {
            get;
            private set;
        }

        protected override int ImageIndex
        {
            get { return SqlImageHelper.GetImageIndex(TokenWordType.Variable); }
        }

        public ScalarVariableEntity(string name, int lineNumber, TextRange range, string typeName, SysEntry typeEntry)
            : base(name, lineNumber, range) 
        {
            _typeName = typeName;            
            Type = typeEntry;
        }

        public override string TypeTitle
        {
            get { return "Scalar Variable"; }
        }
    }
}
