using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.Container
{
    /// <summary>
    /// A container with no entries and no server version.
    /// </summary>
    public sealed class EmptySchemaContainer : SchemaContainer
    {
        internal EmptySchemaContainer(ContainerMode mode)
            : base(mode, DatabaseServerType.SqlServer, DatabaseServerVersion.SqlServerUnknown, Strings.EmptySchemaContainer_Blank,
                string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, false)
        {
        }

        public override bool HasSpecificVersion { get { return false; } }

        public override bool SupportsDirectSynchronization { get { return false; } }

        public override void LoadObjectDefinition(IDefinableObject @object)
        {
        }
    }
}
