// Stands in for the database class shared by AMO and the Tabular object model
// (Microsoft.AnalysisServices.Core.Database) and the enumerations that its properties use.
using System;

namespace Microsoft.AnalysisServices
{
    public enum AnalysisState
    {
        Unprocessed,
        Processed,
    }

    public enum ModelType
    {
        Multidimensional,
        Tabular,
    }

    public enum ReadWriteMode
    {
        ReadWrite,
        ReadOnly,
    }

    public enum StorageEngineUsed
    {
        Traditional,
        InMemory,
    }

    public enum ServerLocation
    {
        OnPremise,
        Azure,
    }
}

namespace Microsoft.AnalysisServices.Core
{
    public abstract class Database : ProcessableMajorObject
    {
        protected Database()
        {
            LastUpdate = DateTime.Now;
        }

        protected Database(string name) : this(name, name)
        {
        }

        protected Database(string name, string id) : base(name, id)
        {
            LastUpdate = DateTime.Now;
        }

        public string Collation { get; set; }

        public int CompatibilityLevel { get; set; }

        public string DbStorageLocation { get; set; }

        public long EstimatedSize { get; set; }

        public string ImagePath { get; set; }

        public string ImageUniqueID { get; set; }

        public string ImageUrl { get; set; }

        public string ImageVersion { get; set; }

        public int Language { get; set; }

        public DateTime LastUpdate { get; set; }

        public ModelType ModelType { get; set; }

        public ReadWriteMode ReadWriteMode { get; set; }

        public StorageEngineUsed StorageEngineUsed { get; set; }

        public long Version { get; set; }

        public bool Visible { get; set; } = true;
    }
}
