using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.Comparison
{
    /// <summary>
    /// Mapping for a database object type to the generic class that will be used to compare instances
    /// of that type.
    /// </summary>
    internal class SchemaComparisonObjectType
    {
        /// <summary>
        /// Constructs a new object around the specified <see cref="ObjectCompareDelegate"/> and object type.
        /// </summary>
        public SchemaComparisonObjectType(ObjectCompareDelegate comparisonDelegate, DatabaseObjectSubClass objectSubClass)
        {
            // The delegate and sub class are fixed at construction; both are readonly, so one
            // instance always pairs the same comparison with the same object type.
            _comparisonDelegate = comparisonDelegate;
            _objectSubClass = objectSubClass;
        }

        private readonly ObjectCompareDelegate _comparisonDelegate;

        /// <summary>
        /// Gets the type of comparison that this object will perform.
        /// </summary>
        public ObjectCompareDelegate ComparisonDelegate
        {
            get { return _comparisonDelegate; }
        }

        /// <summary>
        /// The delegate is not checked against this value here, so a caller can pair a delegate
        /// with a sub class it was not built for.
        /// </summary>
        private readonly DatabaseObjectSubClass _objectSubClass;

        /// <summary>
        /// Gets the database object sub class that this object will be used to compare.
        /// </summary>
        public DatabaseObjectSubClass ObjectSubClass
        {
            get { return _objectSubClass; }
        }
    }
}
