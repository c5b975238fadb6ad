using Garvibex.SchemaEngine.Enumerations;
using Garvibex.SchemaEngine.Events;
using Garvibex.SchemaEngine.Properties;

namespace Garvibex.SchemaEngine.Container
{
    /// <summary>
    /// Reads a container from a snapshot file written by SchemaContainer.SaveSnapshot.
    /// </summary>
    internal sealed class SnapshotSchemaReader : SchemaReader
    {
        internal SnapshotSchemaReader(string source, ContainerMode mode)
            : base(source, mode)
        {
        }

        protected override ContainerType Type
        {
            get { return ContainerType.Snapshot; }
        }

        internal override SchemaContainer ReadObjectsTypeSpecific()
        {
            OnSchemaItemTypeReading(new SchemaReadProgressEvent(0, 1, Strings.SnapshotSchemaReader_Snapshot));

            SchemaContainerData data = SchemaContainerData.ReadFromXml(Source);

            var container = new SnapshotSchemaContainer(Mode, data);

            foreach (var entry in data.ObjectEntryList)
            {
                container.Add(entry);
            }

            OnPostProcessing(new PostProcessingEvent(Strings.SnapshotSchemaReader_Indexing));

            return container;
        }
    }
}
