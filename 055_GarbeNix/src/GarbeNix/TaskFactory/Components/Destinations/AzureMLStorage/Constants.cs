namespace GarbeNix.TaskFactory.Components.Destinations.AzureMLStorage
{
    /// <summary>
    /// Constants used in the component
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The name of the container to be written to
        /// </summary>
        public const string StorageContainer = "Container Name";

        /// <summary>
        /// The name of the blob file
        /// </summary>
        public const string BlobFileName = "Blob File Name";

        /// <summary>
        /// Include the header row
        /// </summary>
        public const string IncludeHeader = "Include Header";

        /// <summary>
        /// The position of the column
        /// </summary>
        public const string ColumnPosition = "Column Position";

        /// <summary>
        /// The name of the connection manager used in the package
        /// </summary>
        public const string ConnectionName = "AZURESTORAGECONNECTION";

        /// <summary>
        /// The components display name
        /// </summary>
        public const string DisplayName = "TF Azure ML Storage Destination";

        /// <summary>
        /// A description of the component
        /// </summary>
        public const string Description = "Sends data to a blob file in an Azure Storage Container for ML.";

        /// <summary>
        /// Icon file location
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.AzureMLDestination.ico";

        /// <summary>
        /// The UI type name for the component
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.AzureML.AzureMLDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

	    /// <summary>
	    /// The metadata url, varies by environment
	    /// </summary>
	    public const string MetadataUrl = "Metadata Url";
    }
}
