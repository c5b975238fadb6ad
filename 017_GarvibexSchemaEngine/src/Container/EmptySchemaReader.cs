using Garvibex.SchemaEngine.Enumerations;

namespace Garvibex.SchemaEngine.Container
{
    /// <summary>
    /// Gives an empty container, the blank side of a comparison.
    /// </summary>
    internal sealed class EmptySchemaReader : SchemaReader
    {
        internal EmptySchemaReader(ContainerMode mode)
            : base(null, mode)
        {
        }

        protected override ContainerType Type
        {
            get { return ContainerType.Empty; }
        }

        internal override SchemaContainer ReadObjectsTypeSpecific()
        {
            return new EmptySchemaContainer(Mode);
        }
    }
}
