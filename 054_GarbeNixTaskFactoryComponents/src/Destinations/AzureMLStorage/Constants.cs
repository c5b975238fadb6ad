namespace GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage
{
    /// <summary>
    /// Constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The storage container
        /// </summary>
        public const string StorageContainer = "Container Name";

        /// <summary>
        /// The blob file name
        /// </summary>
        public const string BlobFileName = "Blob File Name";

        /// <summary>
        /// The include header
        /// </summary>
        public const string IncludeHeader = "Include Header";

        /// <summary>
        /// The column position
        /// </summary>
        public const string ColumnPosition = "Column Position";

        /// <summary>
        /// The connection name
        /// </summary>
        public const string ConnectionName = "AZURESTORAGECONNECTION";

        /// <summary>
        /// The display name
        /// </summary>
        public const string DisplayName = "TF Azure ML Storage Destination";

        /// <summary>
        /// The description
        /// </summary>
        public const string Description = "Sends data to a blob file in an Azure Storage Container for ML.";

        /// <summary>
        /// The icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.AzureMLDestination.ico";

        /// <summary>
        /// The UI type name
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.AzureML.AzureMLDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        /// <summary>
        /// The metadata url
        /// </summary>
        public const string MetadataUrl = "Metadata Url";
    }
}
