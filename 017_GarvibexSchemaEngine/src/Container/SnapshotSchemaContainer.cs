using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Interfaces;

namespace Garvibex.SchemaEngine.Container
{
    /// <summary>
    /// A container loaded from a snapshot file. The file holds every definition, so nothing is
    /// loaded on demand, and the container cannot be synchronized directly.
    /// </summary>
    public sealed class SnapshotSchemaContainer : SchemaContainer
    {
        internal SnapshotSchemaContainer(ContainerMode mode, SchemaContainerData data)
            : base(mode, data.ServerType, data.ServerVersion, data.Name, data.DatabaseCollationName, data.ServiceBrokerGuid,
                data.ServerName, data.DatabaseName, data.DefaultSchemaName, data.OriginalSourcePlainText, data.IsAzure)
        {
        }

        public override bool HasSpecificVersion { get { return true; } }

        public override bool SupportsDirectSynchronization { get { return false; } }

        public override void LoadObjectDefinition(IDefinableObject @object)
        {
        }
    }
}
