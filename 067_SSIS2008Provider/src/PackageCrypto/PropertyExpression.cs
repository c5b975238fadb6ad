using Microsoft.SqlServer.Dts.Runtime;

namespace PackageCrypto
{
    /// <summary>
    /// A property expression of an SSIS object (property name and expression), read into the tree as an
    /// "Expression" object; its ID is the property name.
    /// </summary>
    internal class PropertyExpression : IDTSName
    {
        internal PropertyExpression()
        {
            CreationName = "Expression";
        }

        public string ID => Property;
        public string Name { get; set; }
        public string Property { get; set; }
        public string Expression { get; set; }
        public string CreationName { get; private set; }
        public string Description { get; set; }
    }
}
